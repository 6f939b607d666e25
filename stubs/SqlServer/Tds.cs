/*
 * Stand-in for Microsoft SQL Server (not to be had here): the TDS side. It speaks what Mono's
 * SqlClient sends: PRELOGIN (no encryption), LOGIN7 with a SQL login, SQL batches, RPC calls
 * (sp_executesql and a few procedures) and attention, and answers with result sets of the types
 * the program reads, row counts and SQL Server's error tokens.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn
{
    /// <summary>A column of a result set: its name and the TDS type its values travel as.</summary>
    public enum ColumnKind { Int, BigInt, Bit, Float, DateTime, Text, Binary }

    public class ResultSet
    {
        public List<string> Names = new List<string>();
        public List<ColumnKind> Kinds = new List<ColumnKind>();
        public List<object[]> Rows = new List<object[]>();
    }

    /// <summary>Reads request messages from the client and writes response messages to it.</summary>
    public class TdsStream
    {
        public const byte Batch = 0x01, Rpc = 0x03, Attention = 0x06, Login7 = 0x10, PreLogin = 0x12;

        private readonly NetworkStream m_stream;
        public int PacketSize = 4096;

        public TdsStream(NetworkStream stream) { m_stream = stream; }

        /// <summary>The next whole message (all its packets), or null when the client has gone.</summary>
        public byte[] ReadMessage(out byte type)
        {
            type = 0;
            MemoryStream message = new MemoryStream();
            while (true)
            {
                byte[] header = ReadExactly(8);
                if (header == null) return null;
                type = header[0];
                int length = (header[2] << 8) | header[3];
                byte[] body = ReadExactly(length - 8);
                if (body == null) return null;
                message.Write(body, 0, body.Length);
                if ((header[1] & 0x01) != 0) return message.ToArray();
            }
        }

        private byte[] ReadExactly(int count)
        {
            byte[] buffer = new byte[count];
            int read = 0;
            while (read < count)
            {
                int n = m_stream.Read(buffer, read, count - read);
                if (n <= 0) return null;
                read += n;
            }
            return buffer;
        }

        public void WriteMessage(byte type, byte[] payload)
        {
            int chunk = PacketSize - 8, offset = 0;
            byte packetId = 1;
            do
            {
                int size = Math.Min(chunk, payload.Length - offset);
                bool last = offset + size >= payload.Length;
                byte[] packet = new byte[size + 8];
                packet[0] = type;
                packet[1] = (byte)(last ? 0x01 : 0x00);
                packet[2] = (byte)((size + 8) >> 8);
                packet[3] = (byte)(size + 8);
                // Bytes 4 and 5 stay zero here, where SQL Server sends the process ID of the
                // session.
                packet[6] = packetId++;
                Buffer.BlockCopy(payload, offset, packet, 8, size);
                m_stream.Write(packet, 0, packet.Length);
                offset += size;
            } while (offset < payload.Length);
            m_stream.Flush();
        }
    }

    /// <summary>Builds the token stream of one response.</summary>
    public class TokenWriter
    {
        public const ushort DoneMore = 0x01, DoneError = 0x02, DoneCount = 0x10, DoneAttention = 0x20;
        public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };

        private readonly MemoryStream m_buffer = new MemoryStream();
        private readonly BinaryWriter m_writer;

        public TokenWriter() { m_writer = new BinaryWriter(m_buffer, Encoding.Unicode); }

        public byte[] ToArray() { return m_buffer.ToArray(); }

        private void BVarChar(string text)
        {
            m_writer.Write((byte)text.Length);
            m_writer.Write(Encoding.Unicode.GetBytes(text));
        }

        private void UsVarChar(string text)
        {
            m_writer.Write((ushort)text.Length);
            m_writer.Write(Encoding.Unicode.GetBytes(text));
        }

        /// <summary>A token with a two-byte length before its body.</summary>
        private void Token(byte token, Action<BinaryWriter> body)
        {
            MemoryStream part = new MemoryStream();
            body(new BinaryWriter(part, Encoding.Unicode));
            m_writer.Write(token);
            m_writer.Write((ushort)part.Length);
            m_writer.Write(part.ToArray());
        }

        public void EnvChange(byte type, string newValue, string oldValue)
        {
            Token(0xE3, w =>
            {
                w.Write(type);
                w.Write((byte)newValue.Length); w.Write(Encoding.Unicode.GetBytes(newValue));
                w.Write((byte)oldValue.Length); w.Write(Encoding.Unicode.GetBytes(oldValue));
            });
        }

        public void CollationChange()
        {
            Token(0xE3, w => { w.Write((byte)7); w.Write((byte)5); w.Write(Collation); w.Write((byte)0); });
        }

        public void LoginAck(uint tdsVersion)
        {
            Token(0xAD, w =>
            {
                w.Write((byte)1);
                w.Write((byte)(tdsVersion >> 24)); w.Write((byte)(tdsVersion >> 16));
                w.Write((byte)(tdsVersion >> 8)); w.Write((byte)tdsVersion);
                // The program name and the version bytes below are fixed, whereas SQL Server
                // reports its own product name and build.
                string name = "Microsoft SQL Server";
                w.Write((byte)name.Length); w.Write(Encoding.Unicode.GetBytes(name));
                w.Write(new byte[] { 8, 0, 0x07, 0xF7 });
            });
        }

        /// <summary>An ERROR (class 11 and up) or INFO token, as SQL Server words it.</summary>
        public void Message(int number, byte state, byte severity, string text, string server)
        {
            Token((byte)(severity > 10 ? 0xAA : 0xAB), w =>
            {
                w.Write(number); w.Write(state); w.Write(severity);
                w.Write((ushort)text.Length); w.Write(Encoding.Unicode.GetBytes(text));
                w.Write((byte)server.Length); w.Write(Encoding.Unicode.GetBytes(server));
                // The procedure name is always empty and the line number always 1, where SQL
                // Server reports the procedure and the line that the message came from.
                w.Write((byte)0);
                w.Write(1);
            });
        }

        /// <summary>The end of a statement; command is 0xC1 for a SELECT, 0xC3 for a statement that changes rows.</summary>
        public void Done(ushort status, long rowCount, ushort command = 0xC1)
        {
            m_writer.Write((byte)0xFD);
            m_writer.Write(status);
            m_writer.Write(command);
            m_writer.Write(rowCount);
        }

        public void DoneInProc(ushort status, long rowCount, ushort command = 0xC1)
        {
            m_writer.Write((byte)0xFF);
            m_writer.Write(status);
            m_writer.Write(command);
            m_writer.Write(rowCount);
        }

        public void DoneProc(ushort status)
        {
            m_writer.Write((byte)0xFE);
            m_writer.Write(status);
            m_writer.Write((ushort)0xE0);
            m_writer.Write(0L);
        }

        public void ReturnStatus(int value)
        {
            m_writer.Write((byte)0x79);
            m_writer.Write(value);
        }

        public void Result(ResultSet result)
        {
            m_writer.Write((byte)0x81);
            m_writer.Write((ushort)result.Names.Count);
            for (int i = 0; i < result.Names.Count; i++)
            {
                // Every column gets user type 0 and only the nullable flag, whereas SQL Server
                // sets further flags per column, such as identity or updatable.
                m_writer.Write(0);
                m_writer.Write((ushort)0x0001);
                switch (result.Kinds[i])
                {
                    case ColumnKind.Int: m_writer.Write((byte)0x26); m_writer.Write((byte)4); break;
                    case ColumnKind.BigInt: m_writer.Write((byte)0x26); m_writer.Write((byte)8); break;
                    case ColumnKind.Bit: m_writer.Write((byte)0x68); m_writer.Write((byte)1); break;
                    case ColumnKind.Float: m_writer.Write((byte)0x6D); m_writer.Write((byte)8); break;
                    case ColumnKind.DateTime: m_writer.Write((byte)0x6F); m_writer.Write((byte)8); break;
                    case ColumnKind.Binary: m_writer.Write((byte)0xA5); m_writer.Write((ushort)0xFFFF); break;
                    // Every text column travels as nvarchar(max) with this fixed collation,
                    // whatever its declared type and length, where SQL Server sends the declared
                    // type, such as varchar or nvarchar(50).
                    default: m_writer.Write((byte)0xE7); m_writer.Write((ushort)0xFFFF); m_writer.Write(Collation); break;
                }
                BVarChar(result.Names[i]);
            }
            foreach (object[] row in result.Rows)
            {
                m_writer.Write((byte)0xD1);
                for (int i = 0; i < row.Length; i++) Value(result.Kinds[i], row[i]);
            }
        }

        private void Value(ColumnKind kind, object value)
        {
            bool isNull = value == null || value is DBNull;
            switch (kind)
            {
                case ColumnKind.Int:
                    if (isNull) { m_writer.Write((byte)0); return; }
                    m_writer.Write((byte)4); m_writer.Write(Convert.ToInt32(value)); return;
                case ColumnKind.BigInt:
                    if (isNull) { m_writer.Write((byte)0); return; }
                    m_writer.Write((byte)8); m_writer.Write(Convert.ToInt64(value)); return;
                case ColumnKind.Bit:
                    if (isNull) { m_writer.Write((byte)0); return; }
                    m_writer.Write((byte)1); m_writer.Write((byte)(Convert.ToBoolean(value) ? 1 : 0)); return;
                case ColumnKind.Float:
                    if (isNull) { m_writer.Write((byte)0); return; }
                    m_writer.Write((byte)8); m_writer.Write(Convert.ToDouble(value)); return;
                case ColumnKind.DateTime:
                    if (isNull) { m_writer.Write((byte)0); return; }
                    DateTime date = Convert.ToDateTime(value);
                    m_writer.Write((byte)8);
                    m_writer.Write((int)(date.Date - new DateTime(1900, 1, 1)).TotalDays);
                    m_writer.Write((uint)Math.Round(date.TimeOfDay.TotalMilliseconds * 0.3));
                    return;
                case ColumnKind.Binary:
                    Plp(isNull ? null : (byte[])value);
                    return;
                default:
                    Plp(isNull ? null : Encoding.Unicode.GetBytes(Convert.ToString(value)));
                    return;
            }
        }

        /// <summary>A value of a (MAX) type: its length, one chunk, the terminator.</summary>
        private void Plp(byte[] data)
        {
            if (data == null) { m_writer.Write(ulong.MaxValue); return; }
            m_writer.Write((ulong)data.Length);
            if (data.Length > 0) { m_writer.Write(data.Length); m_writer.Write(data); }
            m_writer.Write(0);
        }
    }

    /// <summary>Reads the fields of a request.</summary>
    public class TokenReader
    {
        private readonly BinaryReader m_reader;
        public TokenReader(byte[] data) { m_reader = new BinaryReader(new MemoryStream(data), Encoding.Unicode); }

        public bool AtEnd { get { return m_reader.BaseStream.Position >= m_reader.BaseStream.Length; } }

        public void SkipAllHeaders()
        {
            long start = m_reader.BaseStream.Position;
            uint total = m_reader.ReadUInt32();
            m_reader.BaseStream.Position = start + total;
        }

        public string RestAsText()
        {
            byte[] rest = m_reader.ReadBytes((int)(m_reader.BaseStream.Length - m_reader.BaseStream.Position));
            return Encoding.Unicode.GetString(rest);
        }

        public byte Byte() { return m_reader.ReadByte(); }
        public ushort UShort() { return m_reader.ReadUInt16(); }
        public string Chars(int count) { return Encoding.Unicode.GetString(m_reader.ReadBytes(count * 2)); }

        /// <summary>The value of one RPC parameter, after its TYPE_INFO.</summary>
        public object ParameterValue()
        {
            byte type = m_reader.ReadByte();
            switch (type)
            {
                case 0x30: return (int)m_reader.ReadByte();
                case 0x34: return (int)m_reader.ReadInt16();
                case 0x38: return m_reader.ReadInt32();
                case 0x7F: return m_reader.ReadInt64();
                case 0x32: return m_reader.ReadByte() != 0;
                case 0x3E: return m_reader.ReadDouble();
                case 0x26: case 0x68: case 0x6D: case 0x6F: case 0x6E: case 0x24:
                    {
                        m_reader.ReadByte();
                        int length = m_reader.ReadByte();
                        if (length == 0) return DBNull.Value;
                        byte[] data = m_reader.ReadBytes(length);
                        return FixedValue(type, data);
                    }
                case 0x6A: case 0x6C:
                    {
                        m_reader.ReadByte(); m_reader.ReadByte(); byte scale = m_reader.ReadByte();
                        int length = m_reader.ReadByte();
                        if (length == 0) return DBNull.Value;
                        bool positive = m_reader.ReadByte() == 1;
                        byte[] digits = m_reader.ReadBytes(length - 1);
                        decimal number = 0, factor = 1;
                        foreach (byte b in digits) { number += b * factor; factor *= 256; }
                        for (int i = 0; i < scale; i++) number /= 10;
                        return positive ? number : -number;
                    }
                case 0x2A:
                    {
                        byte scale = m_reader.ReadByte();
                        int length = m_reader.ReadByte();
                        if (length == 0) return DBNull.Value;
                        byte[] data = m_reader.ReadBytes(length);
                        long ticks = 0;
                        for (int i = length - 4; i >= 0; i--) ticks = ticks * 256 + data[i];
                        for (int i = scale; i < 7; i++) ticks *= 10;
                        int days = data[length - 3] | (data[length - 2] << 8) | (data[length - 1] << 16);
                        return new DateTime(1, 1, 1).AddDays(days).AddTicks(ticks);
                    }
                case 0xE7: case 0xA7: case 0xEF: case 0xAF: case 0xA5: case 0xAD:
                    {
                        ushort max = m_reader.ReadUInt16();
                        bool isText = type != 0xA5 && type != 0xAD;
                        if (isText) m_reader.ReadBytes(5);
                        byte[] data;
                        if (max == 0xFFFF)
                        {
                            ulong total = m_reader.ReadUInt64();
                            if (total == ulong.MaxValue) return DBNull.Value;
                            MemoryStream all = new MemoryStream();
                            for (int chunk = m_reader.ReadInt32(); chunk > 0; chunk = m_reader.ReadInt32())
                                all.Write(m_reader.ReadBytes(chunk), 0, chunk);
                            data = all.ToArray();
                        }
                        else
                        {
                            ushort length = m_reader.ReadUInt16();
                            if (length == 0xFFFF) return DBNull.Value;
                            data = m_reader.ReadBytes(length);
                        }
                        if (!isText) return data;
                        // Single-byte text is decoded with the platform's default encoding,
                        // whereas SQL Server uses the code page of the collation sent with the
                        // parameter.
                        return type == 0xE7 || type == 0xEF ? Encoding.Unicode.GetString(data) : Encoding.Default.GetString(data);
                    }
                default:
                    // SQL Server accepts more parameter types than this list, such as date, time
                    // and datetimeoffset.
                    throw new NotSupportedException(string.Format("The stand-in server takes no parameter of TDS type 0x{0:X2}.", type));
            }
        }

        private static object FixedValue(byte type, byte[] data)
        {
            switch (type)
            {
                case 0x26:
                    if (data.Length == 1) return (int)data[0];
                    if (data.Length == 2) return (int)BitConverter.ToInt16(data, 0);
                    if (data.Length == 4) return BitConverter.ToInt32(data, 0);
                    return BitConverter.ToInt64(data, 0);
                case 0x68: return data[0] != 0;
                case 0x6D: return data.Length == 4 ? BitConverter.ToSingle(data, 0) : BitConverter.ToDouble(data, 0);
                case 0x6F:
                    if (data.Length == 4)
                        return new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(data, 0)).AddMinutes(BitConverter.ToUInt16(data, 2));
                    return new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(data, 0)).AddMilliseconds(BitConverter.ToUInt32(data, 4) / 0.3);
                case 0x6E:
                    if (data.Length == 4) return BitConverter.ToInt32(data, 0) / 10000m;
                    return ((long)BitConverter.ToInt32(data, 0) << 32 | BitConverter.ToUInt32(data, 4)) / 10000m;
                default: return new Guid(data);
            }
        }
    }
}
