// Stand-in for Microsoft SQL Server: the TDS wire format (packets, tokens, data types) as the
// published protocol describes it, for the types this project sends and reads.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn
{
    /// <summary>
    /// Every column is declared with user type 0 and flags 0x0001 (nullable and nothing else),
    /// whatever its real definition. SQL Server sets these flags per column, for example for a NOT
    /// NULL or identity column.
    /// </summary>
    public enum ColumnType { Int, BigInt, Bit, Float, DateTime, NVarChar, Binary8, VarBinary }

    public class Column
    {
        public string Name;
        public ColumnType Type;
    }

    /// <summary>Reads request messages and writes response messages split into packets.</summary>
    public class TdsConnection
    {
        public const byte Batch = 0x01, Rpc = 0x03, Reply = 0x04, Attention = 0x06, Login7 = 0x10, TransactionManager = 0x0E, PreLogin = 0x12;
        private readonly NetworkStream m_Stream;
        public int PacketSize = 4096;

        public TdsConnection(NetworkStream stream)
        {
            m_Stream = stream;
        }

        /// <summary>Reads packets up to the end of a message; null when the client has gone.</summary>
        public byte[] ReadMessage(out byte type, out byte status)
        {
            MemoryStream message = new MemoryStream();
            type = 0;
            status = 0;
            byte[] header = new byte[8];
            bool first = true;
            while (true)
            {
                if (!ReadExactly(header, 8)) return null;
                if (first) { type = header[0]; status = header[1]; first = false; }
                int length = (header[2] << 8) | header[3];
                byte[] body = new byte[length - 8];
                if (!ReadExactly(body, body.Length)) return null;
                message.Write(body, 0, body.Length);
                if ((header[1] & 0x01) != 0) return message.ToArray();
            }
        }

        private bool ReadExactly(byte[] buffer, int count)
        {
            int read = 0;
            while (read < count)
            {
                int n = m_Stream.Read(buffer, read, count - read);
                if (n <= 0) return false;
                read += n;
            }
            return true;
        }

        public void Send(byte type, byte[] data)
        {
            int chunk = PacketSize - 8, offset = 0;
            byte packetId = 1;
            do
            {
                int length = Math.Min(chunk, data.Length - offset);
                bool last = offset + length >= data.Length;
                byte[] packet = new byte[length + 8];
                // In every packet, bytes 4 and 5 (the SPID) and byte 7 (the window) stay zero. SQL
                // Server fills bytes 4 and 5 with the session's server process ID.
                packet[0] = type;
                packet[1] = (byte)(last ? 1 : 0);
                packet[2] = (byte)((length + 8) >> 8);
                packet[3] = (byte)(length + 8);
                packet[6] = packetId++;
                Buffer.BlockCopy(data, offset, packet, 8, length);
                m_Stream.Write(packet, 0, packet.Length);
                offset += length;
            } while (offset < data.Length);
            m_Stream.Flush();
        }
    }

    /// <summary>Builds the tokens of one response.</summary>
    public class TokenWriter
    {
        public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
        public const byte Done = 0xFD, DoneProc = 0xFE, DoneInProc = 0xFF;
        public const ushort DoneMore = 0x01, DoneError = 0x02, DoneCount = 0x10;
        public const ushort CmdSelect = 0xC1, CmdInsert = 0xC3, CmdDelete = 0xC4, CmdUpdate = 0xC5;
        private static readonly DateTime Epoch = new DateTime(1900, 1, 1);
        private readonly MemoryStream m_Buffer = new MemoryStream();
        private readonly BinaryWriter w;

        public TokenWriter()
        {
            w = new BinaryWriter(m_Buffer, Encoding.Unicode);
        }

        public byte[] ToArray()
        {
            return m_Buffer.ToArray();
        }

        private static byte[] Ucs2(string s)
        {
            return Encoding.Unicode.GetBytes(s ?? "");
        }

        private void BVarChar(string s)
        {
            w.Write((byte)(s ?? "").Length);
            w.Write(Ucs2(s));
        }

        private void UsVarChar(string s)
        {
            w.Write((ushort)(s ?? "").Length);
            w.Write(Ucs2(s));
        }

        /// <summary>ENVCHANGE with text values (database 1, language 2, packet size 4).</summary>
        public void EnvChange(byte type, string newValue, string oldValue)
        {
            byte[] n = Ucs2(newValue), o = Ucs2(oldValue);
            w.Write((byte)0xE3);
            w.Write((ushort)(3 + n.Length + o.Length));
            w.Write(type);
            BVarChar(newValue);
            BVarChar(oldValue);
        }

        /// <summary>ENVCHANGE with binary values (collation 7, transaction begin 8, commit 9, rollback 10).</summary>
        public void EnvChange(byte type, byte[] newValue, byte[] oldValue)
        {
            w.Write((byte)0xE3);
            w.Write((ushort)(3 + newValue.Length + oldValue.Length));
            w.Write(type);
            w.Write((byte)newValue.Length);
            w.Write(newValue);
            w.Write((byte)oldValue.Length);
            w.Write(oldValue);
        }

        /// <summary>LOGINACK; the TDS version goes back in network byte order.</summary>
        public void LoginAck(byte[] tdsVersion)
        {
            const string program = "Microsoft SQL Server";
            w.Write((byte)0xAD);
            w.Write((ushort)(1 + 4 + 1 + program.Length * 2 + 4));
            w.Write((byte)1);
            w.Write(tdsVersion);
            BVarChar(program);
            w.Write(new byte[] { 11, 0, 0, 0 });
        }

        public void Error(int number, string message, string procedure)
        {
            byte[] text = Ucs2(message), server = Ucs2("standin"), proc = Ucs2(procedure);
            w.Write((byte)0xAA);
            w.Write((ushort)(4 + 1 + 1 + 2 + text.Length + 1 + server.Length + 1 + proc.Length + 4));
            // Every error written here has state 1, class 16, server name standin and line number
            // 1, whatever its number and message. SQL Server sends each error's own state,
            // severity, server name and line.
            w.Write(number);
            w.Write((byte)1);
            w.Write((byte)16);
            UsVarChar(message);
            BVarChar("standin");
            BVarChar(procedure);
            w.Write(1);
        }

        public void DoneToken(byte token, ushort status, ushort command, long count)
        {
            w.Write(token);
            w.Write(status);
            w.Write(command);
            w.Write(count);
        }

        public void ReturnStatus(int value)
        {
            w.Write((byte)0x79);
            w.Write(value);
        }

        public void ColumnMetadata(IList<Column> columns)
        {
            w.Write((byte)0x81);
            w.Write((ushort)columns.Count);
            foreach (Column c in columns)
            {
                w.Write(0u);
                w.Write((ushort)0x0001);
                switch (c.Type)
                {
                    case ColumnType.Int: w.Write((byte)0x26); w.Write((byte)4); break;
                    case ColumnType.BigInt: w.Write((byte)0x26); w.Write((byte)8); break;
                    case ColumnType.Bit: w.Write((byte)0x68); w.Write((byte)1); break;
                    case ColumnType.Float: w.Write((byte)0x6D); w.Write((byte)8); break;
                    case ColumnType.DateTime: w.Write((byte)0x6F); w.Write((byte)8); break;
                    // NVarChar and VarBinary columns are always declared with the 0xFFFF
                    // maximum-length marker, so their values go out in chunked PLP form. SQL
                    // Server declares a column of fixed maximum length with that length and sends
                    // its values with a two-byte length.
                    case ColumnType.NVarChar: w.Write((byte)0xE7); w.Write((ushort)0xFFFF); w.Write(Collation); break;
                    case ColumnType.Binary8: w.Write((byte)0xAD); w.Write((ushort)8); break;
                    case ColumnType.VarBinary: w.Write((byte)0xA5); w.Write((ushort)0xFFFF); break;
                }
                BVarChar(c.Name);
            }
        }

        public void Row(IList<Column> columns, object[] values)
        {
            w.Write((byte)0xD1);
            for (int i = 0; i < columns.Count; i++)
            {
                object v = values[i];
                bool isNull = v == null || v is DBNull;
                switch (columns[i].Type)
                {
                    case ColumnType.Int:
                        if (isNull) w.Write((byte)0); else { w.Write((byte)4); w.Write(Convert.ToInt32(v)); }
                        break;
                    case ColumnType.BigInt:
                        if (isNull) w.Write((byte)0); else { w.Write((byte)8); w.Write(Convert.ToInt64(v)); }
                        break;
                    case ColumnType.Bit:
                        if (isNull) w.Write((byte)0); else { w.Write((byte)1); w.Write((byte)(Convert.ToInt64(v) != 0 ? 1 : 0)); }
                        break;
                    case ColumnType.Float:
                        if (isNull) w.Write((byte)0); else { w.Write((byte)8); w.Write(Convert.ToDouble(v)); }
                        break;
                    case ColumnType.DateTime:
                        if (isNull) w.Write((byte)0);
                        else
                        {
                            DateTime d = Values.ToDateTime(v);
                            w.Write((byte)8);
                            w.Write((int)(d.Date - Epoch).TotalDays);
                            w.Write((uint)Math.Round(d.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond));
                        }
                        break;
                    case ColumnType.NVarChar:
                        if (isNull) w.Write(ulong.MaxValue);
                        else
                        {
                            byte[] text = Ucs2(Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture));
                            w.Write((ulong)text.Length);
                            if (text.Length > 0) { w.Write((uint)text.Length); w.Write(text); }
                            w.Write(0u);
                        }
                        break;
                    case ColumnType.Binary8:
                        if (isNull) w.Write((ushort)0xFFFF); else { w.Write((ushort)8); w.Write(Values.RowVersionBytes(v)); }
                        break;
                    case ColumnType.VarBinary:
                        if (isNull) w.Write(ulong.MaxValue);
                        else
                        {
                            byte[] data = (byte[])v;
                            w.Write((ulong)data.Length);
                            if (data.Length > 0) { w.Write((uint)data.Length); w.Write(data); }
                            w.Write(0u);
                        }
                        break;
                }
            }
        }
    }

    /// <summary>Reads the parts of a request message.</summary>
    public class RequestReader
    {
        private static readonly DateTime Epoch = new DateTime(1900, 1, 1);
        private static readonly Encoding Latin1 = Encoding.Latin1;
        private readonly byte[] m_Data;
        public int Position;

        public RequestReader(byte[] data)
        {
            m_Data = data;
        }

        public bool AtEnd { get { return Position >= m_Data.Length; } }
        public byte Byte() { return m_Data[Position++]; }
        public ushort UShort() { ushort v = BitConverter.ToUInt16(m_Data, Position); Position += 2; return v; }
        public int Int() { int v = BitConverter.ToInt32(m_Data, Position); Position += 4; return v; }
        public long Long() { long v = BitConverter.ToInt64(m_Data, Position); Position += 8; return v; }
        public byte[] Bytes(int n) { byte[] b = new byte[n]; Buffer.BlockCopy(m_Data, Position, b, 0, n); Position += n; return b; }
        public string Unicode(int chars) { string s = Encoding.Unicode.GetString(m_Data, Position, chars * 2); Position += chars * 2; return s; }

        /// <summary>Skips ALL_HEADERS (TDS 7.2 and later), which leads batches, RPCs and transaction requests.</summary>
        public void SkipAllHeaders()
        {
            int total = BitConverter.ToInt32(m_Data, Position);
            if (total >= 4 && total <= m_Data.Length - Position) Position += total;
        }

        /// <summary>Reads one RPC parameter value after its TYPE_INFO.</summary>
        public object Value()
        {
            byte type = Byte();
            switch (type)
            {
                case 0x26: case 0x68: case 0x6D: case 0x6F:
                {
                    Byte();
                    int length = Byte();
                    if (length == 0) return DBNull.Value;
                    byte[] b = Bytes(length);
                    if (type == 0x68) return b[0] != 0 ? 1L : 0L;
                    if (type == 0x6D) return length == 4 ? (double)BitConverter.ToSingle(b, 0) : BitConverter.ToDouble(b, 0);
                    if (type == 0x6F)
                    {
                        if (length == 4) return Epoch.AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2));
                        return Epoch.AddDays(BitConverter.ToInt32(b, 0)).AddTicks((long)Math.Round(BitConverter.ToUInt32(b, 4) * (double)TimeSpan.TicksPerSecond / 300));
                    }
                    if (length == 1) return (long)b[0];
                    if (length == 2) return (long)BitConverter.ToInt16(b, 0);
                    if (length == 4) return (long)BitConverter.ToInt32(b, 0);
                    return BitConverter.ToInt64(b, 0);
                }
                case 0xA7: case 0xAF: case 0xE7: case 0xEF: case 0xA5: case 0xAD:
                {
                    bool unicode = type == 0xE7 || type == 0xEF, binary = type == 0xA5 || type == 0xAD;
                    ushort max = UShort();
                    if (!binary) Position += 5;
                    byte[] b;
                    if (max == 0xFFFF) b = Plp();
                    else
                    {
                        ushort length = UShort();
                        b = length == 0xFFFF ? null : Bytes(length);
                    }
                    if (b == null) return DBNull.Value;
                    // Any 8-byte binary or varbinary parameter becomes a rowversion number, read
                    // high byte first, while SQL Server keeps such a parameter as bytes. Other
                    // lengths stay byte arrays.
                    if (binary) return b.Length == 8 ? Values.RowVersion(b) : (object)b;
                    return unicode ? Encoding.Unicode.GetString(b) : Latin1.GetString(b);
                }
                case 0x23: case 0x63: case 0x22:
                {
                    Int();
                    if (type != 0x22) Position += 5;
                    int length = Int();
                    if (length == -1) return DBNull.Value;
                    byte[] b = Bytes(length);
                    if (type == 0x22) return b;
                    return type == 0x63 ? Encoding.Unicode.GetString(b) : Latin1.GetString(b);
                }
                default:
                    // Parameter types outside the cases above, such as decimal, uniqueidentifier,
                    // date or datetime2, end the request with this exception. SQL Server accepts
                    // them.
                    throw new NotSupportedException("The SQL Server stand-in does not take parameters of TDS type 0x" + type.ToString("X2") + ".");
            }
        }

        private byte[] Plp()
        {
            ulong total = (ulong)Long();
            if (total == ulong.MaxValue) return null;
            MemoryStream data = new MemoryStream();
            while (true)
            {
                int chunk = Int();
                if (chunk == 0) break;
                data.Write(Bytes(chunk), 0, chunk);
            }
            return data.ToArray();
        }
    }

    /// <summary>Conversions between what SQLite keeps and what TDS carries.</summary>
    public static class Values
    {
        public const string DateFormat = "yyyy-MM-dd HH:mm:ss.fff";

        public static DateTime ToDateTime(object v)
        {
            if (v is DateTime) return (DateTime)v;
            return DateTime.Parse(Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture), System.Globalization.CultureInfo.InvariantCulture);
        }

        /// <summary>A rowversion is kept in SQLite as an integer and travels as 8 bytes, high byte first.</summary>
        public static byte[] RowVersionBytes(object v)
        {
            if (v is byte[]) return (byte[])v;
            long n = Convert.ToInt64(v);
            byte[] b = BitConverter.GetBytes(n);
            Array.Reverse(b);
            return b;
        }

        public static long RowVersion(byte[] b)
        {
            byte[] copy = (byte[])b.Clone();
            Array.Reverse(copy);
            return BitConverter.ToInt64(copy, 0);
        }

        /// <summary>The value as SQLite binds it: dates as sortable text.</summary>
        public static object ToSqlite(object v)
        {
            if (v is DateTime) return ((DateTime)v).ToString(DateFormat, System.Globalization.CultureInfo.InvariantCulture);
            return v ?? DBNull.Value;
        }
    }
}
