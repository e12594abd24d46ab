// Stand-in for SQL Server for this project: reading request data and writing response tokens of the
// TDS protocol ([MS-TDS], version 7.4), only the parts that 004_ProductWebSrv's SqlClient uses.
using System;
using System.Globalization;
using System.IO;
using System.Text;

namespace SqlServer
{
    // Reads the little-endian fields of a request message.
    sealed class TdsReader
    {
        readonly byte[] b;
        public int Pos;
        public TdsReader(byte[] data) { b = data; }
        public bool More => Pos < b.Length;
        public int U8() => b[Pos++];
        public int U16() { Pos += 2; return b[Pos - 2] | b[Pos - 1] << 8; }
        public uint U32() { Pos += 4; return BitConverter.ToUInt32(b, Pos - 4); }
        public ulong U64() { Pos += 8; return BitConverter.ToUInt64(b, Pos - 8); }
        public byte[] Bytes(int n) { Pos += n; return b[(Pos - n)..Pos]; }
        public string Str(int chars) => Encoding.Unicode.GetString(Bytes(chars * 2));
        public string Rest() => Encoding.Unicode.GetString(Bytes(b.Length - Pos));
        public void SkipAllHeaders() => Pos += (int)BitConverter.ToUInt32(b, Pos);

        // One RPC parameter value (TYPE_INFO + data), in the form SQLite takes (null for NULL).
        public object Value()
        {
            int type = U8();
            switch (type)
            {
                case 0x26: // INTN
                    U8();
                    return U8() switch { 0 => null, 1 => (long)U8(), 2 => (long)(short)U16(), 4 => (long)(int)U32(), _ => (long)U64() };
                case 0x68: // BITN
                    U8();
                    return U8() == 0 ? null : U8() != 0 ? 1L : 0L;
                case 0x6E: // MONEYN
                    U8();
                    return U8() switch
                    {
                        0 => null,
                        4 => (double)((int)U32() / 10000m),
                        _ => (double)(((long)(int)U32() << 32 | U32()) / 10000m)
                    };
                case 0x6F: // DATETIMN
                    U8();
                    int len = U8();
                    if (len == 0) return null;
                    if (len == 4) return Engine.DateText(new DateTime(1900, 1, 1).AddDays(U16()).AddMinutes(U16()));
                    int days = (int)U32();
                    return Engine.DateText(Engine.FromSql(days, U32()));
                case 0x6D: // FLTN
                    U8();
                    return U8() switch { 0 => null, 4 => (double)BitConverter.ToSingle(Bytes(4)), _ => BitConverter.ToDouble(Bytes(8)) };
                case 0xE7: case 0xEF: case 0xA7: case 0xAF: // NVARCHAR, NCHAR, VARCHAR, CHAR
                {
                    int max = U16();
                    // The collation is skipped and VARCHAR is always read as Latin1; SQL Server
                    // decodes by the collation's code page.
                    Pos += 5; // collation
                    var s = max == 0xFFFF ? Plp() : Var();
                    return s == null ? null : (type >= 0xE0 ? Encoding.Unicode : Encoding.Latin1).GetString(s);
                }
                case 0xA5: case 0xAD: // BIGVARBINARY, BIGBINARY (timestamp)
                    return U16() == 0xFFFF ? Plp() : Var();
                default:
                    throw new NotSupportedException($"TDS parameter type 0x{type:X2} is not supported");
            }
        }

        byte[] Var() { int n = U16(); return n == 0xFFFF ? null : Bytes(n); }

        byte[] Plp()
        {
            if (U64() == ulong.MaxValue) return null;
            var ms = new MemoryStream();
            for (int n; (n = (int)U32()) != 0;) ms.Write(Bytes(n));
            return ms.ToArray();
        }
    }

    // Builds a response message of TDS tokens.
    sealed class TdsWriter
    {
        public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 }; // SQL_Latin1_General_CP1_CI_AS
        readonly MemoryStream ms = new MemoryStream();
        public byte[] ToArray() => ms.ToArray();
        public void U8(int v) => ms.WriteByte((byte)v);
        public void U16(int v) { U8(v); U8(v >> 8); }
        public void U32(long v) { U16((int)v); U16((int)(v >> 16)); }
        public void U64(long v) { U32(v); U32(v >> 32); }
        public void Bytes(byte[] b) => ms.Write(b);
        public void BVarChar(string s) { U8(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
        public void BVarByte(byte[] b) { U8(b.Length); Bytes(b); }

        // A token whose body starts with its 2-byte length.
        void Sized(int token, Action body)
        {
            U8(token);
            long at = ms.Position;
            U16(0);
            body();
            long end = ms.Position;
            ms.Position = at;
            U16((int)(end - at - 2));
            ms.Position = end;
        }

        public void EnvChange(int type, string newValue, string oldValue) =>
            Sized(0xE3, () => { U8(type); BVarChar(newValue); BVarChar(oldValue); });

        public void EnvChange(int type, byte[] newValue, byte[] oldValue) =>
            Sized(0xE3, () => { U8(type); BVarByte(newValue); BVarByte(oldValue); });

        public void LoginAck() => Sized(0xAD, () =>
        {
            U8(1);                              // T-SQL
            Bytes(new byte[] { 0x74, 0, 0, 4 }); // TDS 7.4
            BVarChar("Microsoft SQL Server");
            // The server version sent is fixed, not the version of a real server.
            Bytes(new byte[] { 11, 0, 0, 0 });
        });

        public void Error(int number, string message) => Sized(0xAA, () =>
        {
            // The number, state, class and line come from the caller or are fixed values; SQL
            // Server reports the actual values for each error, and here the server name is fixed
            // too.
            U32(number);
            U8(1);  // state
            U8(16); // class: the client raises SqlException
            U16(message.Length);
            Bytes(Encoding.Unicode.GetBytes(message));
            BVarChar("dbserver.example");
            BVarChar("");
            U32(1); // line
        });

        // token: 0xFD DONE, 0xFE DONEPROC, 0xFF DONEINPROC; status bits 0x01 MORE, 0x02 ERROR, 0x10 COUNT, 0x20 ATTN.
        public void Done(int token, int status, int curCmd, long count)
        {
            U8(token); U16(status); U16(curCmd); U64(count);
        }

        public void ReturnStatus(int value) { U8(0x79); U32(value); }

        public void Rows(Result res)
        {
            U8(0x81); // COLMETADATA
            U16(res.Names.Length);
            for (int i = 0; i < res.Names.Length; i++)
            {
                var k = res.Kinds[i];
                // Every column except rowversion is reported as nullable, where SQL Server reports
                // each column's real nullability.
                U32(k == Kind.Binary ? 80 : 0); // user type 80: timestamp
                U16(k == Kind.Binary ? 0 : 1);  // flags: nullable
                switch (k)
                {
                    case Kind.Int: U8(0x26); U8(4); break;
                    // Every text column is described as nvarchar(4000), whatever its declared
                    // length, even max.
                    case Kind.NVarChar: U8(0xE7); U16(8000); Bytes(Collation); break;
                    case Kind.Money: U8(0x6E); U8(8); break;
                    case Kind.DateTime: U8(0x6F); U8(8); break;
                    case Kind.Bit: U8(0x68); U8(1); break;
                    case Kind.Binary: U8(0xAD); U16(8); break;
                }
                BVarChar(res.Names[i]);
            }
            foreach (var row in res.Rows)
            {
                U8(0xD1); // ROW
                for (int i = 0; i < row.Length; i++) Value(res.Kinds[i], row[i]);
            }
        }

        void Value(Kind k, object v)
        {
            if (v is DBNull)
            {
                if (k == Kind.NVarChar || k == Kind.Binary) U16(0xFFFF); else U8(0);
                return;
            }
            switch (k)
            {
                case Kind.Int: U8(4); U32(Convert.ToInt32(v)); break;
                case Kind.NVarChar:
                    var s = Encoding.Unicode.GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture));
                    U16(s.Length); Bytes(s); break;
                case Kind.Money:
                    long units = (long)Math.Round(Convert.ToDecimal(v) * 10000m);
                    U8(8); U32(units >> 32); U32(units); break;
                case Kind.DateTime:
                    var (days, ticks) = Engine.ToSql(DateTime.Parse((string)v, CultureInfo.InvariantCulture));
                    U8(8); U32(days); U32(ticks); break;
                case Kind.Bit: U8(1); U8(Convert.ToInt64(v) != 0 ? 1 : 0); break;
                case Kind.Binary: var b = (byte[])v; U16(b.Length); Bytes(b); break;
            }
        }
    }
}
