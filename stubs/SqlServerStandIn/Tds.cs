// Stands in for Microsoft SQL Server: the TDS 7.4 wire format (packets, the client's requests, the
// server's tokens) as far as System.Data.SqlClient uses it against the Forms2021 schema.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

namespace SqlServerStandIn
{
    /// <summary>One client message: its packet type, the reset-connection flag and the joined payload.</summary>
    internal sealed class TdsMessage
    {
        public byte Type;
        public bool ResetConnection;
        public byte[] Data;
    }

    /// <summary>Reads and writes TDS packets on a stream.</summary>
    internal sealed class TdsStream
    {
        public const byte PreLogin = 0x12, Login7 = 0x10, SqlBatch = 0x01, Rpc = 0x03, TransactionManager = 0x0E,
            Attention = 0x06, TabularResult = 0x04;
        /// <summary>
        /// Outgoing packets are always cut at 4096 bytes, even when LOGIN7 asked for another packet
        /// size and the login reply confirmed it; SQL Server sends at the negotiated size.
        /// </summary>
        private const int PacketSize = 4096;
        private readonly Stream _stream;

        public TdsStream(Stream stream) { _stream = stream; }

        /// <summary>Reads packets until end of message; null when the client has closed the connection.</summary>
        public TdsMessage Read()
        {
            var data = new MemoryStream();
            var header = new byte[8];
            var message = new TdsMessage();
            while (true)
            {
                if (!ReadExactly(header, 8)) return null;
                int length = (header[2] << 8) | header[3];
                if (length < 8) throw new InvalidDataException("Bad TDS packet length " + length);
                var body = new byte[length - 8];
                if (!ReadExactly(body, body.Length)) return null;
                message.Type = header[0];
                message.ResetConnection |= (header[1] & 0x18) != 0;
                data.Write(body, 0, body.Length);
                if ((header[1] & 0x01) != 0) break;
            }
            message.Data = data.ToArray();
            return message;
        }

        private bool ReadExactly(byte[] buffer, int count)
        {
            int read = 0;
            while (read < count)
            {
                int n = _stream.Read(buffer, read, count - read);
                if (n <= 0) return false;
                read += n;
            }
            return true;
        }

        public void Write(byte type, byte[] payload)
        {
            int offset = 0;
            byte packetId = 1;
            do
            {
                int chunk = Math.Min(PacketSize - 8, payload.Length - offset);
                bool last = offset + chunk >= payload.Length;
                var packet = new byte[chunk + 8];
                packet[0] = type;
                packet[1] = (byte)(last ? 0x01 : 0x00);
                packet[2] = (byte)((chunk + 8) >> 8);
                packet[3] = (byte)(chunk + 8);
                // Bytes 4 and 5, the SPID, stay zero, whereas SQL Server puts the session's id
                // there.
                packet[6] = packetId++;
                Buffer.BlockCopy(payload, offset, packet, 8, chunk);
                _stream.Write(packet, 0, packet.Length);
                offset += chunk;
            } while (offset < payload.Length);
            _stream.Flush();
        }
    }

    /// <summary>Little-endian reader over a message payload.</summary>
    internal sealed class TdsReader
    {
        private readonly byte[] _data;
        public int Position;

        public TdsReader(byte[] data, int position = 0) { _data = data; Position = position; }

        public bool AtEnd => Position >= _data.Length;
        public byte Byte() => _data[Position++];
        public byte Peek() => _data[Position];
        public ushort UShort() { var v = BitConverter.ToUInt16(_data, Position); Position += 2; return v; }
        public int Int() { var v = BitConverter.ToInt32(_data, Position); Position += 4; return v; }
        public uint UInt() { var v = BitConverter.ToUInt32(_data, Position); Position += 4; return v; }
        public long Long() { var v = BitConverter.ToInt64(_data, Position); Position += 8; return v; }
        public ulong ULong() { var v = BitConverter.ToUInt64(_data, Position); Position += 8; return v; }
        public byte[] Bytes(int count) { var b = new byte[count]; Buffer.BlockCopy(_data, Position, b, 0, count); Position += count; return b; }
        public string Unicode(int chars) { var s = Encoding.Unicode.GetString(_data, Position, chars * 2); Position += chars * 2; return s; }
        public string BVarChar() => Unicode(Byte());
        public string UsVarChar() => Unicode(UShort());

        /// <summary>Skips ALL_HEADERS at the start of SQLBatch, RPC and transaction manager requests.</summary>
        public void SkipAllHeaders()
        {
            int total = BitConverter.ToInt32(_data, Position);
            Position += total;
        }
    }

    /// <summary>A column's type as TDS describes it (TYPE_INFO), for parameters, TVP columns and results.</summary>
    internal sealed class TdsType
    {
        public byte Token;
        public int MaxLength;
        public byte Precision, Scale;
        public bool IsPlp => MaxLength == 0xFFFF && (Token == 0xE7 || Token == 0xA7 || Token == 0xA5);

        public static TdsType ReadTypeInfo(TdsReader r)
        {
            var t = new TdsType { Token = r.Byte() };
            switch (t.Token)
            {
                case 0x30: t.MaxLength = 1; break;            // tinyint
                case 0x32: t.MaxLength = 1; break;            // bit
                case 0x34: t.MaxLength = 2; break;            // smallint
                case 0x38: t.MaxLength = 4; break;            // int
                case 0x7F: t.MaxLength = 8; break;            // bigint
                case 0x3E: t.MaxLength = 8; break;            // float
                case 0x3D: t.MaxLength = 8; break;            // datetime
                case 0x28: t.MaxLength = 3; break;            // date
                case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24:
                    t.MaxLength = r.Byte(); break;            // intn, bitn, floatn, moneyn, datetimen, guid
                case 0x6A: case 0x6C:                         // decimaln, numericn
                    t.MaxLength = r.Byte(); t.Precision = r.Byte(); t.Scale = r.Byte(); break;
                case 0x29: case 0x2A: case 0x2B:              // time, datetime2, datetimeoffset
                    t.Scale = r.Byte(); break;
                case 0xE7: case 0xA7: case 0xEF: case 0xAF:   // nvarchar, varchar, nchar, char
                    t.MaxLength = r.UShort(); r.Bytes(5); break;
                case 0xA5: case 0xAD:                         // varbinary, binary
                    t.MaxLength = r.UShort(); break;
                case 0x63: case 0x23:                         // ntext, text
                    t.MaxLength = r.Int(); r.Bytes(5); break;
                default:
                    throw new NotSupportedException($"TDS type 0x{t.Token:X2} is not supported");
            }
            return t;
        }

        /// <summary>Reads one value of this type; strings come back as string, numbers as long/decimal/double/bool, dates as DateTime.</summary>
        public object ReadValue(TdsReader r)
        {
            switch (Token)
            {
                case 0x30: return (long)r.Byte();
                case 0x32: return r.Byte() != 0;
                case 0x34: return (long)(short)r.UShort();
                case 0x38: return (long)r.Int();
                case 0x7F: return r.Long();
                case 0x3E: return BitConverter.Int64BitsToDouble(r.Long());
                case 0x26:
                {
                    int len = r.Byte();
                    switch (len)
                    {
                        case 0: return null;
                        case 1: return (long)r.Byte();
                        case 2: return (long)(short)r.UShort();
                        case 4: return (long)r.Int();
                        default: return r.Long();
                    }
                }
                case 0x68: { int len = r.Byte(); return len == 0 ? null : (object)(r.Byte() != 0); }
                case 0x6D: { int len = r.Byte(); if (len == 0) return null; return len == 4 ? (double)BitConverter.ToSingle(r.Bytes(4), 0) : BitConverter.Int64BitsToDouble(r.Long()); }
                case 0x6A: case 0x6C:
                {
                    int len = r.Byte();
                    if (len == 0) return null;
                    bool positive = r.Byte() == 1;
                    var bytes = r.Bytes(len - 1);
                    var ints = new int[3];
                    for (int i = 0; i < Math.Min(12, bytes.Length); i++) ints[i / 4] |= bytes[i] << (8 * (i % 4));
                    return new decimal(ints[0], ints[1], ints[2], !positive, Scale);
                }
                case 0x28: { int len = r.Byte(); return len == 0 ? null : (object)ReadDate(r); }
                case 0x29: case 0x2A: case 0x2B:
                {
                    int len = r.Byte();
                    if (len == 0) return null;
                    int timeLen = Token == 0x28 ? 0 : (Scale <= 2 ? 3 : Scale <= 4 ? 4 : 5);
                    var timeBytes = r.Bytes(timeLen);
                    long ticks = 0;
                    for (int i = timeLen - 1; i >= 0; i--) ticks = (ticks << 8) | timeBytes[i];
                    for (int i = Scale; i < 7; i++) ticks *= 10;
                    if (Token == 0x29) return new DateTime(ticks);
                    var date = ReadDate(r);
                    if (Token == 0x2B) r.UShort();
                    return date.AddTicks(ticks);
                }
                case 0x6F:
                {
                    int len = r.Byte();
                    if (len == 0) return null;
                    if (len == 4) { int d = r.UShort(); int m = r.UShort(); return new DateTime(1900, 1, 1).AddDays(d).AddMinutes(m); }
                    int days = r.Int(); uint t300 = r.UInt();
                    return new DateTime(1900, 1, 1).AddDays(days).AddMilliseconds(t300 * 10 / 3.0);
                }
                case 0xE7: case 0xEF: case 0x63: case 0xA7: case 0xAF: case 0x23: case 0xA5: case 0xAD:
                {
                    byte[] bytes;
                    if (IsPlp) bytes = ReadPlp(r);
                    else if (Token == 0x63 || Token == 0x23)
                    {
                        int len = r.Int();
                        bytes = len < 0 ? null : r.Bytes(len);
                    }
                    else
                    {
                        int len = r.UShort();
                        bytes = len == 0xFFFF ? null : r.Bytes(len);
                    }
                    if (bytes == null) return null;
                    if (Token == 0xA5 || Token == 0xAD) return bytes;
                    return Token == 0xE7 || Token == 0xEF || Token == 0x63 ? Encoding.Unicode.GetString(bytes) : Encoding.Default.GetString(bytes);
                }
                // Money and uniqueidentifier values, whose type info ReadTypeInfo does read, reach
                // this throw in this stub; SQL Server accepts both as parameters.
                default:
                    throw new NotSupportedException($"TDS type 0x{Token:X2} is not supported");
            }
        }

        private static DateTime ReadDate(TdsReader r)
        {
            var b = r.Bytes(3);
            return new DateTime(1, 1, 1).AddDays(b[0] | (b[1] << 8) | (b[2] << 16));
        }

        private static byte[] ReadPlp(TdsReader r)
        {
            ulong total = r.ULong();
            if (total == ulong.MaxValue) return null;
            var ms = new MemoryStream();
            while (true)
            {
                int chunk = r.Int();
                if (chunk == 0) break;
                ms.Write(r.Bytes(chunk), 0, chunk);
            }
            return ms.ToArray();
        }
    }

    /// <summary>Builds a tabular response: tokens are appended and the whole is sent as one message.</summary>
    internal sealed class TdsResponse
    {
        public const ushort DoneMore = 0x01, DoneError = 0x02, DoneCount = 0x10, DoneAttention = 0x20;
        private readonly MemoryStream _ms = new MemoryStream();

        public byte[] ToArray() => _ms.ToArray();
        public void Byte(byte b) => _ms.WriteByte(b);
        public void UShort(int v) { Byte((byte)v); Byte((byte)(v >> 8)); }
        public void Int(int v) => Bytes(BitConverter.GetBytes(v));
        public void Long(long v) => Bytes(BitConverter.GetBytes(v));
        public void Bytes(byte[] b) => _ms.Write(b, 0, b.Length);
        public void BVarChar(string s) { Byte((byte)s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
        public void UsVarChar(string s) { UShort(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }

        /// <summary>Latin1_General_CI_AS as SqlClient expects it in collation fields.</summary>
        public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };

        private void Token(byte token, Action<TdsResponse> body)
        {
            var inner = new TdsResponse();
            body(inner);
            var bytes = inner.ToArray();
            Byte(token);
            UShort(bytes.Length);
            Bytes(bytes);
        }

        public void LoginAck(string serverName)
        {
            Token(0xAD, t =>
            {
                t.Byte(1);
                t.Bytes(new byte[] { 0x74, 0x00, 0x00, 0x04 });
                t.BVarChar(serverName);
                t.Bytes(new byte[] { 13, 0, 0x10, 0x00 });
            });
        }

        public void EnvChange(byte type, string newValue, string oldValue)
        {
            Token(0xE3, t => { t.Byte(type); t.BVarChar(newValue); t.BVarChar(oldValue); });
        }

        public void EnvChangeBytes(byte type, byte[] newValue, byte[] oldValue)
        {
            Token(0xE3, t =>
            {
                t.Byte(type);
                t.Byte((byte)newValue.Length); t.Bytes(newValue);
                t.Byte((byte)oldValue.Length); t.Bytes(oldValue);
            });
        }

        public void Error(int number, byte severity, string message, string serverName)
        {
            Token(0xAA, t =>
            {
                t.Int(number);
                t.Byte(1);
                t.Byte(severity);
                t.UsVarChar(message);
                t.BVarChar(serverName);
                t.BVarChar("");
                t.Int(1);
            });
        }

        public void Done(byte token, ushort status, ushort command, long rows)
        {
            Byte(token);
            UShort(status);
            UShort(command);
            Long(rows);
        }

        public void ReturnStatus(int value) { Byte(0x79); Int(value); }

        public void ColumnMetadata(IList<SqlColumn> columns)
        {
            Byte(0x81);
            UShort(columns.Count);
            foreach (var c in columns)
            {
                // Every column is flagged nullable: SqlClient under Mono reads a not-nullable INTN
                // column as if it had no length byte.
                Int(0);
                UShort(0x0009);
                switch (c.TypeName)
                {
                    case "bigint": Byte(0x26); Byte(8); break;
                    case "int": Byte(0x26); Byte(4); break;
                    case "bit": Byte(0x68); Byte(1); break;
                    case "float": Byte(0x6D); Byte(8); break;
                    case "date": Byte(0x28); break;
                    case "decimal": case "numeric":
                        Byte(0x6A); Byte(DecimalLength(c.Precision)); Byte(c.Precision); Byte(c.Scale); break;
                    default:
                        // nvarchar(max) columns are described as nvarchar(4000) with byte length
                        // 8000, not as SQL Server's 0xFFFF max type with PLP row values, so their
                        // values go out with a plain two-byte length here.
                        Byte(0xE7); UShort(c.MaxLength > 0 && c.MaxLength <= 4000 ? c.MaxLength * 2 : 8000); Bytes(Collation); break;
                }
                BVarChar(c.Name);
            }
        }

        private static byte DecimalLength(int precision) => (byte)(precision <= 9 ? 5 : precision <= 19 ? 9 : precision <= 28 ? 13 : 17);

        /// <summary>Writes one ROW token; values are as SqlColumn.FromStorage returns them.</summary>
        public void Row(IList<SqlColumn> columns, object[] values)
        {
            Byte(0xD1);
            for (int i = 0; i < columns.Count; i++)
            {
                var c = columns[i];
                var v = values[i];
                switch (c.TypeName)
                {
                    case "bigint": if (v == null) Byte(0); else { Byte(8); Long(Convert.ToInt64(v)); } break;
                    case "int": if (v == null) Byte(0); else { Byte(4); Int(Convert.ToInt32(v)); } break;
                    case "bit": if (v == null) Byte(0); else { Byte(1); Byte((byte)(Convert.ToBoolean(v) ? 1 : 0)); } break;
                    case "float": if (v == null) Byte(0); else { Byte(8); Long(BitConverter.DoubleToInt64Bits(Convert.ToDouble(v))); } break;
                    case "date":
                        if (v == null) Byte(0);
                        else
                        {
                            int days = (int)(((DateTime)v).Date - new DateTime(1, 1, 1)).TotalDays;
                            Byte(3); Byte((byte)days); Byte((byte)(days >> 8)); Byte((byte)(days >> 16));
                        }
                        break;
                    case "decimal": case "numeric":
                        if (v == null) { Byte(0); break; }
                        {
                            var d = (decimal)v;
                            var scaled = Math.Round(Math.Abs(d), c.Scale);
                            for (int s = 0; s < c.Scale; s++) scaled *= 10;
                            var bits = decimal.GetBits(decimal.Truncate(scaled));
                            int len = DecimalLength(c.Precision);
                            Byte((byte)len);
                            Byte((byte)(d < 0 ? 0 : 1));
                            var magnitude = new byte[16];
                            Buffer.BlockCopy(bits, 0, magnitude, 0, 12);
                            _ms.Write(magnitude, 0, len - 1);
                        }
                        break;
                    default:
                        if (v == null) UShort(0xFFFF);
                        else
                        {
                            var bytes = Encoding.Unicode.GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture));
                            UShort(bytes.Length); Bytes(bytes);
                        }
                        break;
                }
            }
        }
    }
}
