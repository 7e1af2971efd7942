// Stand-in for Microsoft SQL Server: reads RPC parameter values (TYPE_INFO + value) into SQLite values.
using System;
using System.Text;

namespace SqlServerStandIn
{
    static class Params
    {
        static Encoding _ansi;
        static Encoding Ansi
        {
            get
            {
                if (_ansi == null)
                {
                    try { _ansi = Encoding.GetEncoding(1252); } catch (Exception) { _ansi = Encoding.GetEncoding(28591); }
                }
                return _ansi;
            }
        }

        static readonly DateTime Base1900 = new DateTime(1900, 1, 1);

        static long Int(PayloadReader r, int len)
        {
            switch (len)
            {
                case 1: return r.Byte();
                case 2: return (short)r.UShort();
                case 4: return r.Int();
                default: return r.Long();
            }
        }

        static DateTime Date3(PayloadReader r)
        {
            int days = r.Byte() | (r.Byte() << 8) | (r.Byte() << 16);
            return new DateTime(1, 1, 1).AddDays(days);
        }

        static long Time(PayloadReader r, int bytes, int scale)
        {
            long v = 0;
            for (int i = 0; i < bytes; i++) v |= (long)r.Byte() << (8 * i);
            for (int i = scale; i < 7; i++) v *= 10;
            return v; // ticks of 100 ns
        }

        /// <summary>A value as SQLite stores it: long, double, string (dates as sortable text), byte[] or null.</summary>
        public static object Read(PayloadReader r)
        {
            byte t = r.Byte();
            int len;
            switch (t)
            {
                case 0x30: return (long)r.Byte();
                case 0x34: return Int(r, 2);
                case 0x38: return Int(r, 4);
                case 0x7F: return Int(r, 8);
                case 0x32: return (long)r.Byte();
                case 0x3E: return BitConverter.ToDouble(r.Bytes(8), 0);
                case 0x3B: return (double)BitConverter.ToSingle(r.Bytes(4), 0);
                case 0x26: r.Byte(); len = r.Byte(); return len == 0 ? null : (object)Int(r, len);
                case 0x68: r.Byte(); len = r.Byte(); return len == 0 ? null : (object)(long)r.Byte();
                case 0x6D:
                    r.Byte(); len = r.Byte();
                    if (len == 0) return null;
                    return len == 4 ? (double)BitConverter.ToSingle(r.Bytes(4), 0) : BitConverter.ToDouble(r.Bytes(8), 0);
                case 0x6E:
                    r.Byte(); len = r.Byte();
                    if (len == 0) return null;
                    if (len == 4) return r.Int() / 10000.0;
                    { long hi = r.Int(); long lo = r.UInt(); return ((hi << 32) | lo) / 10000.0; }
                case 0x6F:
                    r.Byte(); len = r.Byte();
                    if (len == 0) return null;
                    if (len == 4) { int d = r.UShort(), m = r.UShort(); return Engine.DateToText(Base1900.AddDays(d).AddMinutes(m)); }
                    { int d = r.Int(); uint ticks = r.UInt(); return Engine.DateToText(Base1900.AddDays(d).AddMilliseconds(Math.Round(ticks / 0.3))); }
                case 0x6A:
                case 0x6C:
                    {
                        r.Byte(); r.Byte(); int scale = r.Byte();
                        len = r.Byte();
                        if (len == 0) return null;
                        bool positive = r.Byte() == 1;
                        var mag = r.Bytes(len - 1);
                        var parts = new int[4];
                        for (int i = 0; i < mag.Length && i < 16; i++) parts[i / 4] |= mag[i] << (8 * (i % 4));
                        // Decimal and numeric parameters become double here, so digits beyond
                        // about fifteen significant ones are lost, whereas SQL Server keeps them
                        // exact.
                        return (double)new decimal(parts[0], parts[1], parts[2], !positive, (byte)scale);
                    }
                case 0x28:
                    len = r.Byte();
                    return len == 0 ? null : Engine.DateToText(Date3(r));
                case 0x29:
                    { int scale = r.Byte(); len = r.Byte(); if (len == 0) return null; return new TimeSpan(Time(r, len, scale)).ToString(); }
                case 0x2A:
                    {
                        int scale = r.Byte(); len = r.Byte();
                        if (len == 0) return null;
                        long ticks = Time(r, len - 3, scale);
                        return Engine.DateToText(Date3(r).AddTicks(ticks));
                    }
                case 0x2B:
                    {
                        int scale = r.Byte(); len = r.Byte();
                        if (len == 0) return null;
                        long ticks = Time(r, len - 5, scale);
                        var d = Date3(r).AddTicks(ticks);
                        // The time-zone offset is read and dropped, so a datetimeoffset keeps only
                        // its UTC date and time here, while SQL Server keeps the offset.
                        r.UShort();
                        return Engine.DateToText(d);
                    }
                case 0x24:
                    r.Byte(); len = r.Byte();
                    return len == 0 ? null : new Guid(r.Bytes(16)).ToString();
                case 0xE7:
                case 0xEF:
                case 0xA7:
                case 0xAF:
                    {
                        int max = r.UShort(); r.Bytes(5);
                        byte[] data;
                        if (max == 0xFFFF) data = r.Plp();
                        else { len = r.UShort(); data = len == 0xFFFF ? null : r.Bytes(len); }
                        if (data == null) return null;
                        return t == 0xE7 || t == 0xEF ? Encoding.Unicode.GetString(data) : Ansi.GetString(data);
                    }
                case 0xA5:
                case 0xAD:
                    {
                        int max = r.UShort();
                        if (max == 0xFFFF) return r.Plp();
                        len = r.UShort();
                        return len == 0xFFFF ? null : r.Bytes(len);
                    }
                case 0x22:
                case 0x23:
                case 0x63:
                    {
                        r.Int();
                        if (t != 0x22) r.Bytes(5);
                        len = r.Int();
                        if (len < 0) return null;
                        var data = r.Bytes(len);
                        return t == 0x22 ? (object)data : t == 0x63 ? Encoding.Unicode.GetString(data) : Ansi.GetString(data);
                    }
                case 0xF1:
                    {
                        // Typed XML bound to a schema collection is refused here, while SQL Server
                        // accepts it.
                        if (r.Byte() != 0) throw new NotSupportedException("XML schema collections are not supported.");
                        var data = r.Plp();
                        return data == null ? null : Encoding.Unicode.GetString(data);
                    }
            }
            // Other types, such as sql_variant or table-valued parameters, are refused here, while
            // SQL Server accepts them.
            throw new NotSupportedException("Parameter type 0x" + t.ToString("X2") + " is not supported.");
        }
    }
}
