#!/usr/bin/env bash
# Setup for the SQL Server stand-in (stubs/SqlServer): points dbserver.example at this machine and makes
# a local Kerberos realm, so that SqlClient's integrated login (SSPI, i.e. Kerberos) gets a ticket for
# MSSQLSvc/dbserver.example. Run as root; running it again does no harm.
set -e
realm=EXAMPLE
keytab=/etc/krb5kdc/productsystem.keytab
if ! grep -q '[[:space:]]dbserver\.example\b' /etc/hosts; then
    [ -z "$(tail -c1 /etc/hosts)" ] || echo >>/etc/hosts
    echo '127.0.0.1 dbserver.example' >>/etc/hosts
fi
cat >/etc/krb5.conf <<CONF
[libdefaults]
    default_realm = $realm
    rdns = false
    dns_canonicalize_hostname = false
    dns_lookup_kdc = false
    dns_lookup_realm = false
[realms]
    $realm = {
        kdc = 127.0.0.1
        admin_server = 127.0.0.1
    }
[domain_realm]
    .example = $realm
    dbserver.example = $realm
CONF
mkdir -p /var/lib/krb5kdc /etc/krb5kdc
if [ ! -f /var/lib/krb5kdc/principal ]; then
    kdb5_util create -s -r "$realm" -P "$(head -c 24 /dev/urandom | base64)" >/dev/null
    rm -f "$keytab"
fi
for p in productsystem MSSQLSvc/dbserver.example MSSQLSvc/dbserver.example:1433; do
    kadmin.local -r "$realm" -q "getprinc $p" 2>/dev/null | grep -q '^Principal:' ||
        kadmin.local -r "$realm" -q "addprinc -randkey $p" >/dev/null 2>&1
done
[ -f "$keytab" ] || kadmin.local -r "$realm" -q "ktadd -k $keytab -norandkey productsystem" >/dev/null
pgrep -x krb5kdc >/dev/null || krb5kdc
kinit -k -t "$keytab" "productsystem@$realm"
