// SQL Server stand-in: the TDS side. Packets, PRELOGIN/LOGIN7, SQL batches, RPC calls, transaction
// manager requests and bulk loads in; tokens and typed values out.
using System;
using System.Collections.Generic;
using System.Data.SqlTypes;
using System.Globalization;
using System.IO;
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn
{
    /// <summary>Little-endian reader over one request.</summary>
    class R
    {
        public byte[] B; public int Pos;
        public R(byte[] b) { B = b; }
        public bool More => Pos < B.Length;
        public byte U8() => B[Pos++];
        public ushort U16() { Pos += 2; return BitConverter.ToUInt16(B, Pos - 2); }
        public int I32() { Pos += 4; return BitConverter.ToInt32(B, Pos - 4); }
        public uint U32() => (uint)I32();
        public ulong U64() { Pos += 8; return BitConverter.ToUInt64(B, Pos - 8); }
        public byte[] Bytes(int n) { var r = new byte[n]; Array.Copy(B, Pos, r, 0, n); Pos += n; return r; }
        public string Chars(int n) => Encoding.Unicode.GetString(Bytes(n * 2));
        public string BVarChar() => Chars(U8());
        public void SkipAllHeaders() { Pos += I32(); }
    }

    /// <summary>Little-endian writer of the response tokens.</summary>
    class W
    {
        public MemoryStream M = new MemoryStream();
        public void U8(int v) => M.WriteByte((byte)v);
        public void U16(int v) { U8(v); U8(v >> 8); }
        public void I32(int v) => Bytes(BitConverter.GetBytes(v));
        public void I64(long v) => Bytes(BitConverter.GetBytes(v));
        public void Bytes(byte[] b) => M.Write(b, 0, b.Length);
        public void BVarChar(string s) { U8(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
        public void USVarChar(string s) { U16(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
        public void Token(byte token, Action<W> body) { var w = new W(); body(w); U8(token); U16((int)w.M.Length); w.M.WriteTo(M); }
        public void Done(byte token, int status, int cmd, long count) { U8(token); U16(status); U16(cmd); I64(count); }
        public void Error(int number, string msg) => Token(0xAA, w => { w.I32(number); w.U8(1); w.U8(16); w.USVarChar(msg); w.BVarChar("sqlserver"); w.BVarChar(""); w.I32(1); });
        public void EnvChange(int type, byte[] nv, byte[] ov) => Token(0xE3, w => { w.U8(type); w.U8(nv.Length); w.Bytes(nv); w.U8(ov.Length); w.Bytes(ov); });
        public void EnvChange(int type, string nv, string ov) => Token(0xE3, w => { w.U8(type); w.BVarChar(nv); w.BVarChar(ov); });
    }

    /// <summary>A TDS type: a result column, an RPC parameter or a bulk-load column.</summary>
    class T
    {
        public byte Type; public int Len; public byte Prec, Scale; public bool Plp, Long, Fixed; public string Name = ""; public int Flags = 0x09; // nullable, updatable "unknown" (bits 2-3), as SQL Server sends a plain result column
        public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 }; // Latin1_General_CI_AS, code page 1252
        static readonly Encoding Ansi = GetAnsi();
        static Encoding GetAnsi() { try { return Encoding.GetEncoding(1252); } catch { return Encoding.GetEncoding(28591); } }
        static readonly DateTime Base1900 = new DateTime(1900, 1, 1);

        public static T Int(int len) => new T { Type = 0x26, Len = len };
        public static T Of(byte type, int len = 0) => new T { Type = type, Len = len };
        public static T Decimal(int p, int s) => new T { Type = 0x6A, Prec = (byte)p, Scale = (byte)s, Len = 17 }; // SQL Server declares every decimal 17 bytes long
        public static T NVarChar() => new T { Type = 0xE7, Len = 0xFFFF, Plp = true };
        public static T VarBinary() => new T { Type = 0xA5, Len = 0xFFFF, Plp = true };

        /// <summary>The type a result column or output parameter goes back as: a declared SQL type name, else the values.</summary>
        public static T FromDecl(string decl, IEnumerable<object> values)
        {
            var d = (decl ?? "").ToLowerInvariant();
            int paren = d.IndexOf('('); var args = paren < 0 ? new string[0] : d.Substring(paren + 1).TrimEnd(')').Split(',');
            var n = (paren < 0 ? d : d.Substring(0, paren)).Trim();
            if (n == "bigint") return Int(8);
            if (n == "smallint") return Int(2);
            if (n == "tinyint") return Int(1);
            if (n == "bit" || n == "boolean") return Of(0x68, 1);
            if (n == "int") return Int(4);
            // money and smallmoney go back as decimal(19,4) and decimal(10,4), not as the money
            // type that SQL Server sends.
            if (n == "money") return Decimal(19, 4);
            if (n == "smallmoney") return Decimal(10, 4);
            if (n == "decimal" || n == "numeric") return Decimal(args.Length > 0 ? int.Parse(args[0]) : 18, args.Length > 1 ? int.Parse(args[1]) : 0);
            // A declared real goes back as an 8-byte float, where SQL Server sends real as 4
            // bytes.
            if (n == "float" || n == "double" || n == "real" && decl != "REAL") return Of(0x6D, 8);
            // date, time, datetime2 and datetimeoffset all go back as datetime, with its
            // 1/300-second steps, where SQL Server sends each as its own type.
            if (n.Contains("date") || n == "time") return Of(0x6F, 8);
            if (n == "uniqueidentifier") return Of(0x24, 16);
            if (n.Contains("binary") || n == "image" || n == "timestamp" || n == "rowversion" || n == "blob" && decl != "BLOB") return VarBinary();
            // Every character type, whatever its declared length or code page, goes back as
            // nvarchar(max), where SQL Server sends the declared type.
            if (n.Contains("char") || n.Contains("text") && decl != "TEXT" || n == "xml" || n == "sysname") return NVarChar();
            // No declared type (an expression, or SQLite's own INTEGER/REAL/TEXT/BLOB): what the values are.
            bool any = false, big = false, dbl = false, str = false, bin = false;
            foreach (var v in values)
            {
                if (v is long l) { any = true; big |= l < int.MinValue || l > int.MaxValue; }
                else if (v is double) dbl = true; else if (v is string) str = true; else if (v is byte[]) bin = true;
            }
            if (str) return NVarChar();
            if (bin) return VarBinary();
            if (dbl || n == "real") return Of(0x6D, 8);
            if (any || n == "integer") return Int(big ? 8 : 4);
            return NVarChar();
        }

        public void WriteInfo(W w)
        {
            w.U8(Type);
            if (Type == 0x6A) { w.U8(Len); w.U8(Prec); w.U8(Scale); }
            else if (Type == 0xE7) { w.U16(0xFFFF); w.Bytes(Collation); }
            else if (Type == 0xA5) w.U16(0xFFFF);
            else w.U8(Len);
        }

        public void WriteValue(W w, object v)
        {
            if (v == null || v is DBNull) { if (Plp) w.I64(-1); else w.U8(0); return; }
            switch (Type)
            {
                case 0x26: { long x = Conv.ToLong(v); w.U8(Len); for (int i = 0; i < Len; i++) w.U8((int)(x >> (8 * i))); break; }
                case 0x68: w.U8(1); w.U8(Conv.ToLong(v) != 0 ? 1 : 0); break;
                case 0x6D: w.U8(8); w.Bytes(BitConverter.GetBytes(Conv.ToDouble(v))); break;
                case 0x6E: { long m = (long)Math.Round(Conv.ToDecimal(v) * 10000m); w.U8(8); w.I32((int)(m >> 32)); w.I32((int)m); break; }
                case 0x6A:
                    {
                        var d = SqlDecimal.ConvertToPrecScale(new SqlDecimal(Math.Round(Conv.ToDecimal(v), Scale, MidpointRounding.AwayFromZero)), Prec, Scale);
                        w.U8(Len); w.U8(d.IsPositive ? 1 : 0);
                        var bytes = new List<byte>(); foreach (var i in d.Data) bytes.AddRange(BitConverter.GetBytes(i));
                        w.Bytes(bytes.GetRange(0, Len - 1).ToArray()); break;
                    }
                case 0x6F:
                    {
                        var dt = Conv.ToDate(v); long ticks = (long)Math.Round((dt - dt.Date).Ticks / 100000m * 3m);
                        int days = (dt.Date - Base1900).Days; if (ticks >= 25920000) { days++; ticks = 0; }
                        w.U8(8); w.I32(days); w.I32((int)ticks); break;
                    }
                case 0x24: w.U8(16); w.Bytes(Conv.ToGuid(v).ToByteArray()); break;
                default:
                    {
                        var b = Type == 0xA5 ? (v as byte[] ?? Encoding.UTF8.GetBytes(Conv.ToStr(v))) : Encoding.Unicode.GetBytes(Conv.ToStr(v));
                        w.I64(b.Length); if (b.Length > 0) { w.I32(b.Length); w.Bytes(b); }
                        w.I32(0); break;
                    }
            }
        }

        /// <summary>TYPE_INFO of an RPC parameter or a bulk-load column.</summary>
        public static T ReadInfo(R r)
        {
            var t = new T { Type = r.U8() };
            switch (t.Type)
            {
                case 0x30: case 0x32: t.Len = 1; t.Fixed = true; break;
                case 0x34: t.Len = 2; t.Fixed = true; break;
                case 0x38: case 0x3A: case 0x3B: case 0x7A: t.Len = 4; t.Fixed = true; break;
                case 0x7F: case 0x3C: case 0x3D: case 0x3E: t.Len = 8; t.Fixed = true; break;
                case 0x1F: t.Fixed = true; break;
                case 0x6A: case 0x6C: t.Len = r.U8(); t.Prec = r.U8(); t.Scale = r.U8(); break;
                case 0x28: break;
                case 0x29: case 0x2A: case 0x2B: t.Scale = r.U8(); break;
                case 0xA5: case 0xAD: t.Len = r.U16(); t.Plp = t.Len == 0xFFFF; break;
                case 0xA7: case 0xAF: case 0xE7: case 0xEF: t.Len = r.U16(); r.Pos += 5; t.Plp = t.Len == 0xFFFF; break;
                case 0x22: t.Len = r.I32(); t.Long = true; break;
                case 0x23: case 0x63: t.Len = r.I32(); r.Pos += 5; t.Long = true; break;
                case 0xF1: if (r.U8() == 1) { r.BVarChar(); r.BVarChar(); r.Chars(r.U16()); } t.Plp = true; break;
                default:
                    if (t.Type == 0x24 || t.Type == 0x26 || t.Type == 0x68 || t.Type == 0x6D || t.Type == 0x6E || t.Type == 0x6F) { t.Len = r.U8(); break; }
                    // sql_variant, user-defined types, table-valued parameters and any other type
                    // not listed throw here, though SQL Server accepts them.
                    throw new NotSupportedException("TDS type 0x" + t.Type.ToString("X2") + " is not supported");
            }
            return t;
        }

        bool UShortLen => Type == 0xA5 || Type == 0xAD || Type == 0xA7 || Type == 0xAF || Type == 0xE7 || Type == 0xEF;

        public object ReadValue(R r)
        {
            byte[] b;
            if (Plp)
            {
                if (r.U64() == ulong.MaxValue) return DBNull.Value;
                var ms = new MemoryStream(); for (int n; (n = r.I32()) != 0;) ms.Write(r.Bytes(n), 0, n);
                b = ms.ToArray();
            }
            else if (Long) { int n = r.I32(); if (n == -1) return DBNull.Value; b = r.Bytes(n); }
            else if (Fixed) b = r.Bytes(Len);
            else if (UShortLen) { int n = r.U16(); if (n == 0xFFFF) return DBNull.Value; b = r.Bytes(n); }
            else { int n = r.U8(); if (n == 0) return DBNull.Value; b = r.Bytes(n); }
            switch (Type)
            {
                case 0x1F: return DBNull.Value;
                case 0x30: case 0x34: case 0x38: case 0x7F: case 0x26:
                    return b.Length == 1 ? b[0] : b.Length == 2 ? BitConverter.ToInt16(b, 0) : b.Length == 4 ? BitConverter.ToInt32(b, 0) : BitConverter.ToInt64(b, 0);
                case 0x32: case 0x68: return b[0] != 0;
                case 0x6A: case 0x6C:
                    {
                        var data = new byte[16]; Array.Copy(b, 1, data, 0, b.Length - 1); var i = new int[4];
                        for (int k = 0; k < 4; k++) i[k] = BitConverter.ToInt32(data, 4 * k);
                        return new SqlDecimal(Prec, Scale, b[0] == 1, i).Value;
                    }
                case 0x3B: case 0x3E: case 0x6D: return b.Length == 4 ? BitConverter.ToSingle(b, 0) : BitConverter.ToDouble(b, 0);
                case 0x3C: case 0x7A: case 0x6E:
                    return (b.Length == 4 ? BitConverter.ToInt32(b, 0) : ((long)BitConverter.ToInt32(b, 0) << 32) | BitConverter.ToUInt32(b, 4)) / 10000m;
                case 0x3A: case 0x3D: case 0x6F:
                    return b.Length == 4 ? Base1900.AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                        : Base1900.AddDays(BitConverter.ToInt32(b, 0)).AddTicks((long)Math.Round(BitConverter.ToInt32(b, 4) * (TimeSpan.TicksPerSecond / 300m)));
                case 0x28: case 0x29: case 0x2A: case 0x2B:
                    {
                        int tl = Type == 0x28 ? 0 : Scale <= 2 ? 3 : Scale <= 4 ? 4 : 5; long units = 0;
                        for (int k = tl - 1; k >= 0; k--) units = units * 256 + b[k];
                        var time = new TimeSpan(units * (long)Math.Pow(10, 7 - Scale));
                        if (Type == 0x29) return time.ToString();
                        var dt = new DateTime(1, 1, 1).AddDays(b[tl] | b[tl + 1] << 8 | b[tl + 2] << 16).Add(time);
                        return Type == 0x2B ? dt.AddMinutes(BitConverter.ToInt16(b, tl + 3)) : dt;
                    }
                case 0x24: return new Guid(b);
                case 0xA7: case 0xAF: case 0x23: return Ansi.GetString(b);
                case 0xE7: case 0xEF: case 0x63: case 0xF1: return Encoding.Unicode.GetString(b);
                default: return b;
            }
        }

        /// <summary>The type an output parameter goes back as, after the one the client sent.</summary>
        public T Returned()
        {
            switch (Type)
            {
                case 0x30: case 0x34: case 0x38: case 0x7F: case 0x26: return Int(Len);
                case 0x32: case 0x68: return Of(0x68, 1);
                case 0x6A: case 0x6C: return Decimal(Prec, Scale);
                case 0x3C: case 0x7A: case 0x6E: return Of(0x6E, 8);
                case 0x3B: case 0x3E: case 0x6D: return Of(0x6D, 8);
                // A datetime2, date or datetimeoffset output parameter comes back as datetime
                // without any offset, and a time one falls to nvarchar, where SQL Server returns
                // the declared type.
                case 0x3A: case 0x3D: case 0x6F: case 0x28: case 0x2A: case 0x2B: return Of(0x6F, 8);
                case 0x24: return Of(0x24, 16);
                case 0xA5: case 0xAD: case 0x22: return VarBinary();
                default: return NVarChar();
            }
        }
    }

    /// <summary>Conversions between SQLite's values (long, double, string, byte[]) and the client's.</summary>
    static class Conv
    {
        public const string DateFormat = "yyyy-MM-dd HH:mm:ss.fff";
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        // an empty string in an integer column is 0, as SQL Server stores '' given for an int
        public static long ToLong(object v) => v is string s ? (bool.TryParse(s, out var f) ? (f ? 1 : 0) : s.Trim() == "" ? 0 : (long)decimal.Parse(s, Inv)) : v is bool b ? (b ? 1 : 0) : Convert.ToInt64(v, Inv);
        public static double ToDouble(object v) => Convert.ToDouble(v, Inv);
        public static decimal ToDecimal(object v) => v is double d ? (decimal)d : Convert.ToDecimal(v, Inv);
        public static Guid ToGuid(object v) => v is byte[] b ? new Guid(b) : Guid.Parse(v.ToString());
        public static string ToStr(object v) => v is double d ? d.ToString("R", Inv) : Convert.ToString(v, Inv);
        public static DateTime ToDate(object v)
        {
            if (v is DateTime dt) return dt;
            if (v is string s) return s.Trim().Length == 0 ? new DateTime(1900, 1, 1) : DateTime.Parse(s, Inv, DateTimeStyles.AllowWhiteSpaces); // '' is 1900-01-01, as in SQL Server
            return new DateTime(1900, 1, 1).AddDays(ToDouble(v));
        }
        /// <summary>A client value as SQLite stores it: dates as text, GUIDs as upper-case text, decimals as REAL.</summary>
        public static object ToDb(object v)
        {
            switch (v)
            {
                case null: return DBNull.Value;
                case bool b: return b ? 1L : 0L;
                case DateTime d: return d.ToString(DateFormat, Inv);
                case Guid g: return g.ToString().ToUpperInvariant();
                case decimal m: return (double)m;
                case float f: return (double)f;
                case byte _: case short _: case int _: return Convert.ToInt64(v);
                default: return v;
            }
        }
    }

    /// <summary>One client connection.</summary>
    class Session
    {
        readonly TcpClient client; readonly NetworkStream ns; readonly Engine eng; int packetSize = 4096;
        public Session(TcpClient c, Engine e) { client = c; ns = c.GetStream(); eng = e; }

        byte[] ReadExact(int n)
        {
            var b = new byte[n];
            for (int got = 0, k; got < n; got += k) if ((k = ns.Read(b, got, n - got)) <= 0) return null;
            return b;
        }

        bool Read(out byte type, out byte status, out byte[] data)
        {
            var ms = new MemoryStream(); type = status = 0; data = null;
            for (bool first = true; ; first = false)
            {
                var h = ReadExact(8); if (h == null) return false;
                if (first) { type = h[0]; status = h[1]; }
                var body = ReadExact(((h[2] << 8) | h[3]) - 8); if (body == null) return false;
                ms.Write(body, 0, body.Length);
                if ((h[1] & 1) != 0) break;
            }
            data = ms.ToArray(); return true;
        }

        void Send(byte type, W w)
        {
            var data = w.M.ToArray(); int max = packetSize - 8, id = 1;
            for (int off = 0; ; off += max)
            {
                int n = Math.Min(max, data.Length - off); bool last = off + n >= data.Length;
                var p = new byte[n + 8];
                // Bytes 4 and 5 of the header, the SPID, stay 0 here, where SQL Server puts the
                // session's id.
                p[0] = type; p[1] = (byte)(last ? 1 : 0); p[2] = (byte)((n + 8) >> 8); p[3] = (byte)(n + 8); p[6] = (byte)id++;
                Array.Copy(data, off, p, 8, n); ns.Write(p, 0, p.Length);
                if (last) break;
            }
        }

        public void Run()
        {
            try
            {
                while (Read(out var type, out var status, out var data))
                {
                    var w = new W();
                    if ((status & 0x08) != 0) eng.Reset();
                    switch (type)
                    {
                        case 0x12: PreLogin(w); break;
                        case 0x10: Login(new R(data), w); break;
                        case 0x01: { var r = new R(data); r.SkipAllHeaders(); eng.Batch(r.Chars((data.Length - r.Pos) / 2), w); break; }
                        case 0x03: eng.Rpc(new R(data), w); break;
                        case 0x0E: eng.TransactionManager(new R(data), w); break;
                        case 0x07: eng.BulkLoad(new R(data), w); break;
                        case 0x06: w.Done(0xFD, 0x20, 0, 0); break;
                        default: throw new NotSupportedException("TDS packet type " + type);
                    }
                    Send(type == 0x12 ? (byte)0x12 : (byte)0x04, w);
                }
            }
            catch (Exception ex) { if (!(ex is IOException)) Console.Error.WriteLine(ex); }
            finally { eng.Close(); client.Close(); }
        }

        static void PreLogin(W w)
        {
            // VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS, then the option data.
            var opts = new[] { new byte[] { 11, 0, 0x0C, 0x38, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[4], new byte[] { 0 } };
            int off = opts.Length * 5 + 1;
            for (int i = 0; i < opts.Length; i++) { w.U8(i); w.U8(off >> 8); w.U8(off); w.U8(0); w.U8(opts[i].Length); off += opts[i].Length; }
            w.U8(0xFF);
            foreach (var o in opts) w.Bytes(o);
        }

        /// <summary>
        /// Any user name and password is accepted and the requested database is never read: the
        /// reply always switches to cu, where SQL Server checks the login and honours the database
        /// asked for.
        /// </summary>
        void Login(R r, W w)
        {
            r.Pos = 8; int size = r.I32();
            w.EnvChange(1, "cu", "master");
            w.EnvChange(7, T.Collation, new byte[0]);
            w.Token(0xAD, t => { t.U8(1); t.Bytes(new byte[] { 0x74, 0, 0, 4 }); t.BVarChar("Microsoft SQL Server"); t.Bytes(new byte[] { 11, 0, 0x0C, 0x38 }); });
            w.EnvChange(4, size.ToString(), packetSize.ToString());
            w.Done(0xFD, 0, 0, 0);
            // The client's packet size is taken as asked, with no bounds, where SQL Server keeps
            // it within 512 to 32767 bytes.
            packetSize = size;
        }
    }
}
