// Stand-in for SQL Server for this project: runs the T-SQL that 004_ProductWebSrv sends on SQLite,
// with the SQL Server behaviour it relies on (IDENTITY, @@IDENTITY, rowversion, GETDATE(), ISNULL,
// '+' between strings) and gives the results SQL Server's column types.
using System;
using System.Buffers.Binary;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Microsoft.Data.Sqlite;

namespace SqlServer
{
    enum Kind { Int, NVarChar, Money, DateTime, Bit, Binary }

    sealed class Result
    {
        public int CurCmd;              // TDS DONE curCmd: 0xC1 SELECT, 0xC3 INSERT, 0xC4 DELETE, 0xC5 UPDATE
        public long Count;
        public string[] Names;          // null when the statement returns no rows
        public Kind[] Kinds;
        public List<object[]> Rows = new List<object[]>();
    }

    sealed class Engine
    {
        // One SQLite connection for all clients; a client holds Lock for a request, or from the
        // start of its transaction to its end (which makes every transaction Serializable).
        public readonly SemaphoreSlim Lock = new SemaphoreSlim(1, 1);
        readonly SqliteConnection db;
        long lastVersion;
        const RegexOptions I = RegexOptions.IgnoreCase;

        public Engine(string schemaFile, string dbFile)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(dbFile)));
            bool create = !File.Exists(dbFile);
            db = new SqliteConnection("Data Source=" + dbFile);
            db.Open();
            db.CreateFunction("GETDATE", () => DateText(System.DateTime.Now));
            db.CreateFunction("NEWVERSION", () =>
            {
                var b = new byte[8];
                BinaryPrimitives.WriteInt64BigEndian(b, Interlocked.Increment(ref lastVersion));
                return b;
            });
            if (create) Exec("BEGIN;" + TranslateSchema(File.ReadAllText(schemaFile)) + "COMMIT;");
            // rowversion values go on from the largest one stored.
            foreach (var (table, column) in Query<(string, string)>("SELECT m.name, p.name FROM sqlite_master m, " +
                "pragma_table_info(m.name) p WHERE m.type = 'table' AND p.type LIKE 'rowversion%'", r => (r.GetString(0), r.GetString(1))))
                foreach (var v in Query($"SELECT max({column}) FROM {table}", r => r.IsDBNull(0) ? 0 : BinaryPrimitives.ReadInt64BigEndian((byte[])r[0])))
                    lastVersion = Math.Max(lastVersion, v);
        }

        // T-SQL CREATE TABLE script -> SQLite: IDENTITY keys become AUTOINCREMENT rowid keys, money is
        // stored as REAL, nvarchar compares case-insensitively (as the collation sent at login), and a
        // rowversion column takes a new value on insert (default) and update (trigger).
        static string TranslateSchema(string ddl)
        {
            ddl = Regex.Replace(ddl, @"^\s*GO\s*$", ";", I | RegexOptions.Multiline);
            ddl = Regex.Replace(ddl, @"\bint\s+IDENTITY\s*(\(\s*\d+\s*,\s*\d+\s*\))?(\s+NOT\s+NULL)?\s+PRIMARY\s+KEY", "INTEGER PRIMARY KEY AUTOINCREMENT", I);
            ddl = Regex.Replace(ddl, @"\bmoney\b", "REAL", I);
            ddl = Regex.Replace(ddl, @"\bnvarchar\s*\(\s*(\d+|max)\s*\)", "$0 COLLATE NOCASE", I);
            var triggers = new StringBuilder();
            foreach (Match t in Regex.Matches(ddl, @"CREATE\s+TABLE\s+(\w+)\s*\(([^;]*)", I))
                foreach (Match v in Regex.Matches(t.Groups[2].Value, @"(\w+)\s+rowversion\b", I))
                    triggers.Append($"CREATE TRIGGER {t.Groups[1].Value}_{v.Groups[1].Value} AFTER UPDATE ON {t.Groups[1].Value} " +
                        $"BEGIN UPDATE {t.Groups[1].Value} SET {v.Groups[1].Value} = NEWVERSION() WHERE rowid = NEW.rowid; END;\n");
            ddl = Regex.Replace(ddl, @"\browversion\b", "rowversion DEFAULT (NEWVERSION())", I);
            return ddl + ";\n" + triggers;
        }

        public void Exec(string sql)
        {
            using var cmd = db.CreateCommand();
            cmd.CommandText = sql;
            cmd.ExecuteNonQuery();
        }

        IEnumerable<T> Query<T>(string sql, Func<SqliteDataReader, T> read)
        {
            using var cmd = db.CreateCommand();
            cmd.CommandText = sql;
            using var r = cmd.ExecuteReader();
            while (r.Read()) yield return read(r);
        }

        // Splits a batch on ';' outside quotes and brackets.
        public static List<string> Split(string sql)
        {
            var list = new List<string>();
            var sb = new StringBuilder();
            char quote = '\0';
            foreach (char c in sql)
            {
                if (quote != '\0') { if (c == quote) quote = '\0'; }
                else if (c == '\'' || c == '"') quote = c;
                else if (c == '[') quote = ']';
                else if (c == ';') { Add(); continue; }
                sb.Append(c);
            }
            Add();
            return list;
            void Add() { if (sb.ToString().Trim().Length > 0) list.Add(sb.ToString().Trim()); sb.Clear(); }
        }

        // The T-SQL that SQLite reads otherwise.
        static string Rewrite(string sql)
        {
            sql = Regex.Replace(sql, @"@@IDENTITY\b", "last_insert_rowid()", I);
            sql = Regex.Replace(sql, @"\bISNULL\s*\(", "IFNULL(", I);
            sql = Regex.Replace(sql, @"('(?:[^']|'')*')\s*\+", "$1 ||");
            return Regex.Replace(sql, @"\+\s*('(?:[^']|'')*')", "|| $1");
        }

        // Runs one statement with the parameters the client sent (values already in SQLite's form).
        public Result Run(string sql, IEnumerable<KeyValuePair<string, object>> parameters)
        {
            using var cmd = db.CreateCommand();
            cmd.CommandText = Rewrite(sql);
            foreach (var p in parameters) cmd.Parameters.AddWithValue(p.Key, p.Value ?? DBNull.Value);
            var res = new Result();
            res.CurCmd = sql.Split(' ', 2)[0].ToUpperInvariant() switch
            {
                "SELECT" => 0xC1, "INSERT" => 0xC3, "DELETE" => 0xC4, "UPDATE" => 0xC5, _ => 0
            };
            using var r = cmd.ExecuteReader();
            if (r.FieldCount == 0) { res.Count = r.RecordsAffected; return res; }
            int n = r.FieldCount;
            res.Names = new string[n];
            res.Kinds = new Kind[n];
            var known = new bool[n];
            for (int i = 0; i < n; i++)
            {
                res.Names[i] = r.GetName(i);
                try { res.Kinds[i] = KindOf(r.GetDataTypeName(i)); } catch (InvalidOperationException) { res.Kinds[i] = Kind.NVarChar; }
            }
            // A column's declared type decides; an expression's (SUM, price * num) comes from its values:
            // integer -> int, real -> money.
            while (r.Read())
            {
                var row = new object[n];
                for (int i = 0; i < n; i++)
                {
                    row[i] = r.GetValue(i);
                    if (row[i] is DBNull) continue;
                    var k = KindOf(r.GetDataTypeName(i));
                    if (!known[i] || k == Kind.Money) res.Kinds[i] = k;
                    known[i] = true;
                }
                res.Rows.Add(row);
            }
            res.Count = res.Rows.Count;
            return res;
        }

        static Kind KindOf(string declared) => declared.ToLowerInvariant() switch
        {
            "int" or "integer" or "bigint" => Kind.Int,
            "real" or "money" => Kind.Money,
            "datetime" => Kind.DateTime,
            "bit" => Kind.Bit,
            "rowversion" => Kind.Binary,
            _ => Kind.NVarChar
        };

        // datetime keeps 1/300 s; stored as sortable text that round-trips exactly through TDS.
        static readonly System.DateTime Base = new System.DateTime(1900, 1, 1);
        public static (int days, uint ticks) ToSql(System.DateTime d)
        {
            int days = (d.Date - Base).Days;
            long t = (long)Math.Round(d.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond);
            if (t >= 300L * 86400) { days++; t = 0; }
            return (days, (uint)t);
        }
        public static System.DateTime FromSql(int days, uint ticks) =>
            Base.AddDays(days).AddMilliseconds((long)(ticks / 0.3 + 0.5));
        public static string DateText(System.DateTime d)
        {
            var (days, ticks) = ToSql(d);
            return FromSql(days, ticks).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture);
        }
    }
}
