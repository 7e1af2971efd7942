// Stand-in for Microsoft SQL Server: reading and writing TDS packets and tokens (MS-TDS, TDS 7.x).
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace SqlServerStandIn
{
    static class TdsType
    {
        public const byte Batch = 0x01, Rpc = 0x03, Reply = 0x04, Attention = 0x06, TransactionManager = 0x0E, Login7 = 0x10, PreLogin = 0x12;
    }

    /// <summary>Reads whole TDS messages (one or more packets up to EOM) from the stream.</summary>
    class TdsReader
    {
        readonly Stream _s;
        public TdsReader(Stream s) { _s = s; }

        void ReadExact(byte[] buf, int count)
        {
            int off = 0;
            while (off < count)
            {
                int n = _s.Read(buf, off, count - off);
                if (n <= 0) throw new EndOfStreamException();
                off += n;
            }
        }

        /// <summary>Returns the message type and its payload, or throws at end of stream.</summary>
        public byte ReadMessage(out byte[] payload)
        {
            var ms = new MemoryStream();
            var head = new byte[8];
            byte type;
            while (true)
            {
                ReadExact(head, 8);
                type = head[0];
                int len = (head[2] << 8) | head[3];
                var body = new byte[len - 8];
                ReadExact(body, body.Length);
                ms.Write(body, 0, body.Length);
                // Only the end-of-message bit is checked. A reset-connection flag is ignored, so
                // session state such as an open transaction survives, whereas SQL Server resets
                // it.
                if ((head[1] & 0x01) != 0) break;
            }
            payload = ms.ToArray();
            return type;
        }
    }

    /// <summary>Builds a reply message and sends it cut into packets of the negotiated size.</summary>
    class TdsWriter
    {
        readonly MemoryStream _buf = new MemoryStream();
        public int PacketSize = 4096;

        public void Byte(byte b) { _buf.WriteByte(b); }
        public void Bytes(byte[] b) { _buf.Write(b, 0, b.Length); }
        public void UShort(int v) { Byte((byte)v); Byte((byte)(v >> 8)); }
        public void Int(int v) { Bytes(BitConverter.GetBytes(v)); }
        public void UInt(uint v) { Bytes(BitConverter.GetBytes(v)); }
        public void Long(long v) { Bytes(BitConverter.GetBytes(v)); }
        public void Unicode(string s) { Bytes(Encoding.Unicode.GetBytes(s)); }
        public void BVarChar(string s) { Byte((byte)s.Length); Unicode(s); }
        public void UsVarChar(string s) { UShort(s.Length); Unicode(s); }

        public void Flush(Stream s)
        {
            var data = _buf.ToArray();
            _buf.SetLength(0);
            int max = PacketSize - 8, off = 0;
            byte id = 1;
            do
            {
                int n = Math.Min(max, data.Length - off);
                var pkt = new byte[n + 8];
                pkt[0] = TdsType.Reply;
                pkt[1] = (byte)(off + n >= data.Length ? 0x01 : 0x00);
                pkt[2] = (byte)((n + 8) >> 8);
                pkt[3] = (byte)(n + 8);
                // Bytes 4 and 5, the server process id, stay zero here, where SQL Server fills in
                // the session's id.
                pkt[6] = id++;
                Buffer.BlockCopy(data, off, pkt, 8, n);
                s.Write(pkt, 0, pkt.Length);
                off += n;
            } while (off < data.Length);
            s.Flush();
        }
    }

    /// <summary>Sequential reader over a request payload.</summary>
    class PayloadReader
    {
        readonly byte[] _b;
        public int Pos;
        public PayloadReader(byte[] b, int pos = 0) { _b = b; Pos = pos; }
        public bool End { get { return Pos >= _b.Length; } }
        public byte Byte() { return _b[Pos++]; }
        public ushort UShort() { var v = BitConverter.ToUInt16(_b, Pos); Pos += 2; return v; }
        public int Int() { var v = BitConverter.ToInt32(_b, Pos); Pos += 4; return v; }
        public uint UInt() { var v = BitConverter.ToUInt32(_b, Pos); Pos += 4; return v; }
        public long Long() { var v = BitConverter.ToInt64(_b, Pos); Pos += 8; return v; }
        public byte[] Bytes(int n) { var r = new byte[n]; Buffer.BlockCopy(_b, Pos, r, 0, n); Pos += n; return r; }
        public string Unicode(int chars) { var s = Encoding.Unicode.GetString(_b, Pos, chars * 2); Pos += chars * 2; return s; }
        public string BVarChar() { return Unicode(Byte()); }
        public string UsVarChar() { return Unicode(UShort()); }

        /// <summary>Skips ALL_HEADERS (TDS 7.2 and later), which starts SQL batch, RPC and TM requests.</summary>
        public void SkipAllHeaders()
        {
            int total = BitConverter.ToInt32(_b, Pos);
            Pos += total;
        }

        /// <summary>Reads a partially length-prefixed value (the MAX types): chunks up to a zero terminator.</summary>
        public byte[] Plp()
        {
            ulong total = (ulong)Long();
            if (total == 0xFFFFFFFFFFFFFFFF) return null;
            var ms = new MemoryStream();
            while (true)
            {
                int n = Int();
                if (n == 0) break;
                ms.Write(_b, Pos, n);
                Pos += n;
            }
            return ms.ToArray();
        }
    }
}
