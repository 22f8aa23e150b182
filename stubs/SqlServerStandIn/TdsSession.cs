// Stand-in for SQL Server: one client connection speaking TDS 7.x (pre-login without encryption, login, SQL
// batches, sp_executesql calls, transaction-manager requests, attention). Written from the protocol description
// (MS-TDS); it answers what System.Data.SqlClient sends, nothing more.
using System.Buffers.Binary;
using System.Globalization;
using System.Net.Sockets;
using System.Numerics;
using System.Text;

namespace SqlServerStandIn;

sealed class TdsSession(TcpClient client, DatabaseStore store)
{
    private const byte Batch = 0x01, Rpc = 0x03, Attention = 0x06, TransactionManager = 0x0E, Login7 = 0x10, PreLogin = 0x12;
    internal static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };   // SQL_Latin1_General_CP1_CI_AS
    private static long lastDescriptor;

    private Stream stream;
    private int packetSize = 4096;
    private byte packetId;
    private SqlEngine engine;
    private long descriptor;

    public void Run()
    {
        using (client)
        {
            stream = client.GetStream();
            try
            {
                while (ReadMessage(out byte type, out byte status, out byte[] body))
                    Handle(type, status, body);
            }
            catch (IOException) { }
            catch (Exception e) { Console.Error.WriteLine(e); }
            finally { engine?.Dispose(); }
        }
    }

    private bool ReadMessage(out byte type, out byte status, out byte[] body)
    {
        var message = new MemoryStream();
        type = status = 0;
        body = null;
        var header = new byte[8];
        for (bool first = true; ; first = false)
        {
            if (!ReadFull(header)) return false;
            if (first) { type = header[0]; status = header[1]; }
            var part = new byte[BinaryPrimitives.ReadUInt16BigEndian(header.AsSpan(2)) - 8];
            if (!ReadFull(part)) return false;
            message.Write(part);
            if ((header[1] & 0x01) != 0) { body = message.ToArray(); return true; }
        }
    }

    private bool ReadFull(byte[] buffer)
    {
        for (int read = 0; read < buffer.Length;)
        {
            int n = stream.Read(buffer, read, buffer.Length - read);
            if (n == 0) return false;
            read += n;
        }
        return true;
    }

    private void Handle(byte type, byte status, byte[] body)
    {
        var w = new TokenWriter();
        // Only the open transaction is rolled back; temporary tables and other session state stay
        // as they were, whereas SQL Server's reset clears them.
        if ((status & 0x08) != 0 && engine != null) engine.Rollback();    // RESETCONNECTION: a pooled connection starts clean
        switch (type)
        {
            case PreLogin: Send(PreLoginResponse()); return;
            case Login7: Login(body, w); break;
            case Batch:
                var text = Encoding.Unicode.GetString(body, AllHeaders(body), body.Length - AllHeaders(body));
                WriteResults(w, engine.ExecuteBatch(text, null), false);
                break;
            case Rpc: RemoteCall(body, w); break;
            case TransactionManager: Transaction(body, w); break;
            // Nothing is cancelled, since each request is fully answered before the next message
            // is read. The reply only acknowledges the attention with DONE's attention bit.
            case Attention: w.Done(0xFD, 0x0020, 0, null); break;
            default:
                w.Error(new SqlError(50000, 20, $"The stand-in does not handle TDS message type {type}."));
                w.Done(0xFD, 0x0002, 0, null);
                break;
        }
        Send(w.ToArray());
    }

    private static int AllHeaders(byte[] body) => BinaryPrimitives.ReadInt32LittleEndian(body);

    private void Send(byte[] payload)
    {
        int chunk = packetSize - 8;
        for (int offset = 0; offset == 0 || offset < payload.Length; offset += chunk)
        {
            int length = Math.Min(chunk, payload.Length - offset);
            var packet = new byte[length + 8];
            packet[0] = 0x04;
            packet[1] = (byte)(offset + length >= payload.Length ? 0x01 : 0x00);
            BinaryPrimitives.WriteUInt16BigEndian(packet.AsSpan(2), (ushort)packet.Length);
            packet[6] = ++packetId;
            Array.Copy(payload, offset, packet, 8, length);
            stream.Write(packet);
            if (payload.Length == 0) break;
        }
        stream.Flush();
    }

    /// <summary>Version 11.0; encryption not supported (ENCRYPT_NOT_SUP); no MARS.</summary>
    private static byte[] PreLoginResponse()
    {
        var options = new (byte Token, byte[] Data)[]
        {
            (0x00, new byte[] { 11, 0, 0x08, 0x34, 0, 0 }),
            (0x01, new byte[] { 0x02 }),
            (0x02, new byte[] { 0x00 }),
            (0x03, new byte[4]),
            (0x04, new byte[] { 0x00 }),
        };
        var ms = new MemoryStream();
        int offset = options.Length * 5 + 1;
        foreach (var (token, data) in options)
        {
            ms.WriteByte(token);
            ms.WriteByte((byte)(offset >> 8)); ms.WriteByte((byte)offset);
            ms.WriteByte(0); ms.WriteByte((byte)data.Length);
            offset += data.Length;
        }
        ms.WriteByte(0xFF);
        foreach (var (_, data) in options) ms.Write(data);
        return ms.ToArray();
    }

    /// <summary>Any login is accepted (a stand-in for sign-in); the database is the one the login names.</summary>
    private void Login(byte[] body, TokenWriter w)
    {
        uint tdsVersion = BinaryPrimitives.ReadUInt32LittleEndian(body.AsSpan(4));
        int requested = BinaryPrimitives.ReadInt32LittleEndian(body.AsSpan(8));
        string database = LoginString(body, 68);
        try
        {
            engine = store.Open(database);
        }
        catch (SqlError e)
        {
            w.Error(e);
            w.Done(0xFD, 0x0002, 0, null);
            return;
        }
        w.EnvChange(1, w.BVarChar(engine.Database), w.BVarChar("master"));
        w.EnvChange(7, w.BVarByte(Collation), w.BVarByte(Array.Empty<byte>()));
        w.EnvChange(2, w.BVarChar("us_english"), w.BVarChar(""));
        packetSize = requested is >= 512 and <= 32767 ? requested : 4096;
        w.EnvChange(4, w.BVarChar(packetSize.ToString(CultureInfo.InvariantCulture)), w.BVarChar("4096"));
        var ack = new TokenWriter();
        ack.Byte(1);
        ack.Bytes(new[] { (byte)(tdsVersion >> 24), (byte)(tdsVersion >> 16), (byte)(tdsVersion >> 8), (byte)tdsVersion });
        ack.Bytes(ack.BVarChar("SQL Server stand-in"));
        ack.Bytes(new byte[] { 11, 0, 0x08, 0x34 });
        w.Token(0xAD, ack.ToArray());
        w.Done(0xFD, 0, 0, null);
    }

    private static string LoginString(byte[] body, int at)
    {
        int offset = BinaryPrimitives.ReadUInt16LittleEndian(body.AsSpan(at));
        int chars = BinaryPrimitives.ReadUInt16LittleEndian(body.AsSpan(at + 2));
        return Encoding.Unicode.GetString(body, offset, chars * 2);
    }

    private void WriteResults(TokenWriter w, List<StatementResult> results, bool inProc)
    {
        for (int k = 0; k < results.Count; k++)
        {
            var r = results[k];
            if (r.Columns != null) w.ResultSet(r.Columns, r.Rows);
            if (r.Error != null) w.Error(r.Error);
            ushort status = (ushort)((k < results.Count - 1 || inProc ? 0x01 : 0) | (r.Error != null ? 0x02 : 0));
            w.Done(inProc ? (byte)0xFF : (byte)0xFD, status, r.CurCmd, r.Error == null ? r.Count : null);
        }
        if (results.Count == 0 && !inProc) w.Done(0xFD, 0, 0, null);
    }

    /// <summary>sp_executesql (by name or ProcID 10): statement, parameter declarations, then the values.</summary>
    private void RemoteCall(byte[] body, TokenWriter w)
    {
        var r = new TdsReader(body, AllHeaders(body));
        int nameLength = r.UInt16();
        string proc = nameLength == 0xFFFF ? (r.UInt16() == 10 ? "sp_executesql" : "?") : r.Unicode(nameLength);
        r.UInt16();                                                   // option flags
        var values = new List<(string Name, object Value)>();
        bool failed = false;
        try
        {
            while (r.More && r.Peek() is not (0x80 or 0xFF))
            {
                string name = r.Unicode(r.Byte());
                r.Byte();                                             // status flags (output parameters are not returned)
                values.Add((name, r.TypedValue()));
            }
        }
        catch (NotSupportedException e) { w.Error(new SqlError(8016, 16, e.Message)); failed = true; }
        if (!failed && (!proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) || values.Count == 0))
        {
            w.Error(new SqlError(2812, 16, $"Could not find stored procedure '{proc}'."));
            failed = true;
        }
        if (!failed)
        {
            var parameters = values.Skip(2).ToDictionary(v => v.Name, v => v.Value, StringComparer.OrdinalIgnoreCase);
            var results = engine.ExecuteBatch(values[0].Value as string ?? "", parameters);
            WriteResults(w, results, true);
            failed = results.Any(x => x.Error != null);
        }
        w.Token(0x79, BitConverter.GetBytes(failed ? -6 : 0), withLength: false);
        w.Done(0xFE, (ushort)(failed ? 0x02 : 0), 0x00E0, null);
    }

    /// <summary>Transaction-manager requests: begin (any isolation level), commit, rollback.</summary>
    private void Transaction(byte[] body, TokenWriter w)
    {
        var r = new TdsReader(body, AllHeaders(body));
        int request = r.UInt16();
        try
        {
            switch (request)
            {
                case 5:
                    r.Byte(); r.Unicode(r.Byte());                    // isolation level, name
                    engine.Begin();
                    Began(w);
                    break;
                case 7 or 8:
                    r.Unicode(r.Byte());
                    bool beginAgain = r.More && (r.Byte() & 0x01) != 0;
                    if (request == 7) engine.Commit(); else engine.Rollback();
                    w.EnvChange((byte)(request == 7 ? 9 : 10), w.BVarByte(Array.Empty<byte>()), w.BVarByte(BitConverter.GetBytes(descriptor)));
                    descriptor = 0;
                    if (beginAgain) { engine.Begin(); Began(w); }
                    break;
                default:
                    throw new SqlError(50000, 16, $"The stand-in does not handle transaction-manager request {request}.");
            }
            w.Done(0xFD, 0, 0, null);
        }
        catch (SqlError e)
        {
            w.Error(e);
            w.Done(0xFD, 0x0002, 0, null);
        }
    }

    private void Began(TokenWriter w)
    {
        descriptor = Interlocked.Increment(ref lastDescriptor);
        w.EnvChange(8, w.BVarByte(BitConverter.GetBytes(descriptor)), w.BVarByte(Array.Empty<byte>()));
    }
}

/// <summary>Reads the typed parameter values of an RPC request.</summary>
sealed class TdsReader(byte[] data, int position)
{
    private int pos = position;
    public bool More => pos < data.Length;
    public byte Peek() => data[pos];
    public byte Byte() => data[pos++];
    public ushort UInt16() { var v = BinaryPrimitives.ReadUInt16LittleEndian(data.AsSpan(pos)); pos += 2; return v; }
    public byte[] Take(int n) { var v = data.AsSpan(pos, n).ToArray(); pos += n; return v; }
    public string Unicode(int chars) => Encoding.Unicode.GetString(Take(chars * 2));

    public object TypedValue()
    {
        byte type = Byte();
        switch (type)
        {
            case 0x30: return Byte();                                              // tinyint
            case 0x32: return Byte() != 0;                                         // bit
            case 0x34: return BitConverter.ToInt16(Take(2));
            case 0x38: return BitConverter.ToInt32(Take(4));
            case 0x7F: return BitConverter.ToInt64(Take(8));
            case 0x3B: return (double)BitConverter.ToSingle(Take(4));
            case 0x3E: return BitConverter.ToDouble(Take(8));
            case 0x3D: return DateTimeValue(Take(8));
            case 0x26 or 0x68 or 0x6D or 0x6F or 0x6E or 0x24:                    // intn, bitn, floatn, datetimen, moneyn, guid
            {
                Byte();
                int length = Byte();
                if (length == 0) return null;
                var v = Take(length);
                return type switch
                {
                    0x26 => length switch { 1 => v[0], 2 => BitConverter.ToInt16(v), 4 => BitConverter.ToInt32(v), _ => BitConverter.ToInt64(v) },
                    0x68 => v[0] != 0,
                    0x6D => length == 4 ? BitConverter.ToSingle(v) : BitConverter.ToDouble(v),
                    0x6F => length == 8 ? DateTimeValue(v) : new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(v)).AddMinutes(BitConverter.ToUInt16(v, 2)),
                    0x6E => (length == 4 ? BitConverter.ToInt32(v) : ((long)BitConverter.ToInt32(v) << 32) | BitConverter.ToUInt32(v, 4)) / 10000m,
                    _ => new Guid(v),
                };
            }
            case 0x6A or 0x6C:                                                     // decimal, numeric
            {
                Byte(); Byte();
                int scale = Byte();
                int length = Byte();
                if (length == 0) return null;
                bool positive = Byte() == 1;
                var magnitude = new BigInteger(Take(length - 1), isUnsigned: true);
                var value = (decimal)magnitude / (decimal)BigInteger.Pow(10, scale);
                return positive ? value : -value;
            }
            case 0x28:                                                             // date
                return Byte() == 0 ? null : Date(Take(3));
            case 0x2A:                                                             // datetime2
            {
                int scale = Byte();
                int length = Byte();
                if (length == 0) return null;
                var v = Take(length);
                return Date(v.AsSpan(length - 3).ToArray()).Add(Time(v.AsSpan(0, length - 3), scale));
            }
            case 0xE7 or 0xEF or 0xA7 or 0xAF or 0xA5 or 0xAD:                    // nvarchar, nchar, varchar, char, varbinary, binary
            {
                int max = UInt16();
                bool unicode = type is 0xE7 or 0xEF, binary = type is 0xA5 or 0xAD;
                if (!binary) Take(5);                                              // collation
                byte[] bytes;
                if (max == 0xFFFF)
                {
                    ulong total = BitConverter.ToUInt64(Take(8));
                    if (total == ulong.MaxValue) return null;
                    var ms = new MemoryStream();
                    for (uint chunk; (chunk = BitConverter.ToUInt32(Take(4))) != 0;) ms.Write(Take((int)chunk));
                    bytes = ms.ToArray();
                }
                else
                {
                    int length = UInt16();
                    if (length == 0xFFFF) return null;
                    bytes = Take(length);
                }
                // varchar and char bytes are read as Latin-1, each byte becoming the code point of
                // the same number, whereas SQL Server's default collation uses code page 1252. The
                // two differ for bytes 0x80 to 0x9F, so a euro sign (0x80 in 1252) arrives as
                // U+0080.
                return binary ? bytes : unicode ? Encoding.Unicode.GetString(bytes) : Encoding.Latin1.GetString(bytes);
            }
            default:
                // Types that SQL Server accepts, such as time (0x29) and datetimeoffset (0x2B),
                // end here and fail the whole call with error 8016.
                throw new NotSupportedException($"The stand-in does not take parameters of TDS type 0x{type:X2}.");
        }
    }

    private static DateTime DateTimeValue(byte[] v) =>
        new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(v)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(v, 4) * 10 / 3.0));

    private static DateTime Date(byte[] v) => new DateTime(1, 1, 1).AddDays(v[0] | v[1] << 8 | v[2] << 16);

    private static TimeSpan Time(ReadOnlySpan<byte> v, int scale)
    {
        long units = 0;
        for (int i = v.Length - 1; i >= 0; i--) units = units << 8 | v[i];
        return TimeSpan.FromTicks(units * (long)Math.Pow(10, 7 - scale));
    }
}

/// <summary>Builds the token stream of a response.</summary>
sealed class TokenWriter
{
    private readonly MemoryStream ms = new();
    private readonly BinaryWriter w;
    public TokenWriter() { w = new BinaryWriter(ms, Encoding.Unicode); }
    public byte[] ToArray() => ms.ToArray();
    public void Byte(byte b) => w.Write(b);
    public void Bytes(byte[] b) => w.Write(b);

    public byte[] BVarChar(string s) => new[] { (byte)s.Length }.Concat(Encoding.Unicode.GetBytes(s)).ToArray();
    public byte[] BVarByte(byte[] b) => new[] { (byte)b.Length }.Concat(b).ToArray();

    public void Token(byte token, byte[] body, bool withLength = true)
    {
        w.Write(token);
        if (withLength) w.Write((ushort)body.Length);
        w.Write(body);
    }

    public void EnvChange(byte type, byte[] newValue, byte[] oldValue) =>
        Token(0xE3, new[] { type }.Concat(newValue).Concat(oldValue).ToArray());

    public void Done(byte token, ushort status, ushort curCmd, long? count)
    {
        w.Write(token);
        w.Write((ushort)(status | (count != null ? 0x10 : 0)));
        w.Write(curCmd);
        w.Write(count ?? 0);
    }

    public void Error(SqlError e)
    {
        var t = new TokenWriter();
        // The state is always 1, the server name is the fixed "standin", the procedure name is
        // empty and the line number is 1. SQL Server reports the real state, server, procedure and
        // line.
        t.w.Write(e.Number);
        t.w.Write((byte)1);
        t.w.Write(e.Class);
        t.w.Write((ushort)e.Message.Length);
        t.w.Write(Encoding.Unicode.GetBytes(e.Message));
        t.Bytes(BVarChar("standin"));
        t.Bytes(BVarChar(""));
        t.w.Write(1);
        Token(0xAA, t.ToArray());
    }

    public void ResultSet(List<Column> columns, List<object[]> rows)
    {
        // Text or binary longer than 4000 characters / 8000 bytes goes as nvarchar(max) / varbinary(max).
        var max = columns.Select((c, i) => rows.Any(r => r[i] is string s && s.Length > 4000 || r[i] is byte[] b && b.Length > 8000)).ToArray();
        w.Write((byte)0x81);
        w.Write((ushort)columns.Count);
        // Whether a column goes as max is decided from the values in this result, not from the
        // column's declared length as in SQL Server. The same query can therefore report
        // nvarchar(4000) or nvarchar(max) depending on its rows.
        for (int i = 0; i < columns.Count; i++)
        {
            w.Write(0u);                                                           // user type
            // Every column is declared nullable with user type 0, whatever its definition. SQL
            // Server sends each column's real nullability and identity flags.
            w.Write((ushort)0x0001);                                               // nullable
            switch (columns[i].Type)
            {
                case ColType.TinyInt: w.Write((byte)0x26); w.Write((byte)1); break;
                case ColType.SmallInt: w.Write((byte)0x26); w.Write((byte)2); break;
                case ColType.Int: w.Write((byte)0x26); w.Write((byte)4); break;
                case ColType.BigInt: w.Write((byte)0x26); w.Write((byte)8); break;
                case ColType.Bit: w.Write((byte)0x68); w.Write((byte)1); break;
                case ColType.Float: w.Write((byte)0x6D); w.Write((byte)8); break;
                case ColType.Real: w.Write((byte)0x6D); w.Write((byte)4); break;
                case ColType.DateTime: w.Write((byte)0x6F); w.Write((byte)8); break;
                case ColType.NVarChar: w.Write((byte)0xE7); w.Write(max[i] ? (ushort)0xFFFF : (ushort)8000); w.Write(TdsSession.Collation); break;
                default: w.Write((byte)0xA5); w.Write(max[i] ? (ushort)0xFFFF : (ushort)8000); break;
            }
            string name = columns[i].Name ?? "";
            Bytes(BVarChar(name.Length > 128 ? name.Substring(0, 128) : name));
        }
        foreach (var row in rows)
        {
            w.Write((byte)0xD1);
            for (int i = 0; i < columns.Count; i++) Value(columns[i].Type, row[i], max[i]);
        }
    }

    private void Value(ColType type, object v, bool max)
    {
        if (type is ColType.NVarChar or ColType.VarBinary)
        {
            var bytes = v == null ? null : v as byte[] ?? Encoding.Unicode.GetBytes((string)v);
            if (max)
            {
                if (bytes == null) { w.Write(ulong.MaxValue); return; }
                w.Write((ulong)bytes.Length);
                if (bytes.Length > 0) { w.Write((uint)bytes.Length); w.Write(bytes); }
                w.Write(0u);
            }
            else if (bytes == null) w.Write((ushort)0xFFFF);
            else { w.Write((ushort)bytes.Length); w.Write(bytes); }
            return;
        }
        if (v == null) { w.Write((byte)0); return; }
        switch (v)
        {
            case byte b: w.Write((byte)1); w.Write(b); break;
            case short s: w.Write((byte)2); w.Write(s); break;
            case int n: w.Write((byte)4); w.Write(n); break;
            case long l: w.Write((byte)8); w.Write(l); break;
            case bool b: w.Write((byte)1); w.Write((byte)(b ? 1 : 0)); break;
            case double d: w.Write((byte)8); w.Write(d); break;
            case float f: w.Write((byte)4); w.Write(f); break;
            case DateTime d:
                w.Write((byte)8);
                int days = (d.Date - new DateTime(1900, 1, 1)).Days;
                long ticks = (long)Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3);
                if (ticks >= 25920000) { days++; ticks -= 25920000; }
                w.Write(days);
                w.Write((uint)ticks);
                break;
        }
    }
}
