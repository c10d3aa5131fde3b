// Stand-in for Microsoft SQL Server, which can't be had here; it is not SQL Server. It listens on
// 127.0.0.1:1433, where SqlClient goes for "data source=(local)", speaks the part of TDS 7.4 that
// the sites' SqlClient uses (PRELOGIN with no encryption, LOGIN7, SQL batches, sp_executesql RPCs,
// browse mode for SqlCommandBuilder, local transactions) and runs the SQL on SQLite through
// Microsoft.Data.Sqlite.
// Usage: SqlServer DATABASE_FILE SCHEMA_SCRIPT (the script runs when the file does not exist yet).
using System.Data;
using System.Globalization;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

// Each accepted connection gets its own Tds object on a pool thread. That object reads a whole
// message, dispatches on its type, builds the reply in buf and sends it as packets, and it opens
// its SQLite file only at login. The static Gate lock makes statements from all connections run
// one at a time, and an open transaction keeps Gate held until its commit or rollback.
var file = args[0];
if (!File.Exists(file))
{
    using var db = Tds.Open(file);
    using var create = db.CreateCommand();
    create.CommandText = File.ReadAllText(args[1]);
    create.ExecuteNonQuery();
}
var listener = new TcpListener(IPAddress.Loopback, 1433);
listener.Start();
Console.WriteLine("SQL Server stand-in on 127.0.0.1:1433, database " + file);
while (true)
{
    var client = await listener.AcceptTcpClientAsync();
    _ = Task.Run(() => new Tds(client.GetStream(), file).Serve());
}

class Tds(NetworkStream net, string file)
{
    static readonly object Gate = new();
    static readonly byte[] Collation = [0x09, 0x04, 0xD0, 0x00, 0x34];
    SqliteConnection db;
    bool fmtOnly, browse;
    long transaction;
    readonly MemoryStream buf = new();
    BinaryWriter W => new(buf, Encoding.Unicode, true);

    public static SqliteConnection Open(string file)
    {
        var db = new SqliteConnection("Data Source=" + file);
        db.Open();
        // GETDATE returns local time as text, not a datetime value as it does in SQL Server.
        db.CreateFunction("GETDATE", () => DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff"));
        return db;
    }

    public void Serve()
    {
        try
        {
            while (Read() is (byte type, byte[] msg))
            {
                buf.SetLength(0);
                switch (type)
                {
                    case 0x12: PreLogin(); break;
                    case 0x10: Login(); break;
                    case 0x01: Batch(Encoding.Unicode.GetString(msg, Headers(msg), msg.Length - Headers(msg))); break;
                    case 0x03: Rpc(msg); break;
                    case 0x0E: Transaction(msg); break;
                    // An attention signal is only acknowledged. Each request here runs to its end
                    // before the next message is read, so nothing is cancelled, unlike SQL Server,
                    // which stops the running batch.
                    case 0x06: Done(0xFD, 0x20, 0, 0); break;
                    default: Done(0xFD, 0, 0, 0); break;
                }
                Send(0x04);
            }
        }
        catch (IOException) { }
        finally
        {
            db?.Dispose();
            if (transaction > 0) Monitor.Exit(Gate);
            net.Dispose();
        }
    }

    // Transaction manager requests: begin (5), commit (7) and rollback (8) of a local transaction,
    // answered with its 8-byte descriptor. While one is open this connection holds Gate, so the
    // other connections' statements wait for its end.
    void Transaction(byte[] msg)
    {
        // Unlike SQL Server, which locks rows or pages, one open transaction here blocks every
        // statement from every other connection until it ends.
        int request = BitConverter.ToUInt16(msg, Headers(msg));
        if (request == 5 && transaction == 0)
        {
            Monitor.Enter(Gate);
            transaction = Environment.TickCount64;
            Run("BEGIN");
            EnvChange(8, [8, .. BitConverter.GetBytes(transaction)], [0]);
        }
        else if (request is 7 or 8 && transaction > 0)
        {
            Run(request == 7 ? "COMMIT" : "ROLLBACK");
            EnvChange((byte)(request + 2), [0], [8, .. BitConverter.GetBytes(transaction)]);
            transaction = 0;
            Monitor.Exit(Gate);
        }
        Done(0xFD, 0, 0, 0);
    }

    void Run(string sql)
    {
        using var cmd = db.CreateCommand();
        cmd.CommandText = sql;
        cmd.ExecuteNonQuery();
    }

    // A message is one or more packets: an 8-byte header (type, status, big-endian length, ...)
    // and a payload; status bit 1 marks the last packet.
    (byte, byte[])? Read()
    {
        var msg = new MemoryStream();
        var head = new byte[8];
        while (true)
        {
            if (!Fill(head)) return null;
            var body = new byte[(head[2] << 8 | head[3]) - 8];
            if (!Fill(body)) return null;
            msg.Write(body);
            if ((head[1] & 1) != 0) return (head[0], msg.ToArray());
        }
    }

    bool Fill(byte[] b)
    {
        for (int n = 0, r; n < b.Length; n += r)
            if ((r = net.Read(b, n, b.Length - n)) == 0) return false;
        return true;
    }

    void Send(byte type)
    {
        var data = buf.ToArray();
        int off = 0, id = 1;
        do
        {
            int len = Math.Min(4088, data.Length - off);
            bool last = off + len == data.Length;
            net.Write([type, (byte)(last ? 1 : 0), (byte)((len + 8) >> 8), (byte)(len + 8), 0, 0, (byte)id++, 0]);
            net.Write(data, off, len);
            off += len;
        } while (off < data.Length);
    }

    static int Headers(byte[] msg) => BitConverter.ToInt32(msg, 0);

    void PreLogin()
    {
        // Options VERSION, ENCRYPTION (2: not supported), INSTOPT and MARS, then the terminator.
        byte[] opts = [0, 1, 2, 4];
        byte[][] vals = [[11, 0, 0x0C, 0x38, 0, 0], [2], [0], [0]];
        int off = opts.Length * 5 + 1;
        var w = W;
        for (int i = 0; i < opts.Length; off += vals[i].Length, i++)
            w.Write([opts[i], (byte)(off >> 8), (byte)off, 0, (byte)vals[i].Length]);
        w.Write((byte)0xFF);
        foreach (var v in vals) w.Write(v);
    }

    void Login()
    {
        // Unlike SQL Server, the LOGIN7 payload is never read, so any user, password or database
        // name is accepted. Every session reports database master and works on the one SQLite
        // file.
        db = Open(file);
        var w = W;
        EnvChange(1, Name("ASPNETKIT"), Name("master"));
        EnvChange(7, [5, .. Collation], [0]);
        var prog = Name("SQL Server stand-in");
        w.Write((byte)0xAD);
        w.Write((short)(10 + prog.Length));
        w.Write([1, 0x74, 0, 0, 4]);
        w.Write(prog);
        w.Write([11, 0, 0x0C, 0x38]);
        Done(0xFD, 0, 0, 0);
    }

    void EnvChange(byte type, byte[] now, byte[] old)
    {
        var w = W;
        w.Write((byte)0xE3);
        w.Write((short)(1 + now.Length + old.Length));
        w.Write(type);
        w.Write(now);
        w.Write(old);
    }

    static byte[] Name(string s) => [(byte)s.Length, .. Encoding.Unicode.GetBytes(s)];

    void Done(byte token, ushort status, ushort cmd, long count)
    {
        var w = W;
        w.Write(token);
        w.Write(status);
        w.Write(cmd);
        w.Write(count);
    }

    // SqlClient wraps a command run with CommandBehavior.SchemaOnly and KeyInfo in these options.
    void Batch(string sql)
    {
        var set = new Regex(@"SET\s+(FMTONLY|NO_BROWSETABLE)\s+(ON|OFF)\s*;?", RegexOptions.IgnoreCase);
        int from = 0;
        foreach (Match m in set.Matches(sql))
        {
            Execute(sql[from..m.Index], [], 0xFD);
            bool on = m.Groups[2].Value.Equals("ON", StringComparison.OrdinalIgnoreCase);
            if (m.Groups[1].Value.Equals("FMTONLY", StringComparison.OrdinalIgnoreCase)) fmtOnly = on; else browse = on;
            from = m.Index + m.Length;
        }
        Execute(sql[from..], [], 0xFD);
        Done(0xFD, 0, 0, 0);
    }

    // sp_executesql: the statement, the declaration of the parameters, then their values.
    void Rpc(byte[] msg)
    {
        var r = new BinaryReader(new MemoryStream(msg), Encoding.Unicode);
        r.BaseStream.Position = Headers(msg);
        int nameLen = r.ReadUInt16();
        if (nameLen == 0xFFFF) r.ReadUInt16(); else r.ReadBytes(nameLen * 2);
        r.ReadUInt16();
        var values = new List<(string, object)>();
        while (r.BaseStream.Position < msg.Length)
        {
            var name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2));
            r.ReadByte();
            values.Add((name, Value(r)));
        }
        Execute((string)values[0].Item2, values.Skip(2).ToList(), 0xFF);
        Done(0xFE, 0, 0xE0, 0);
    }

    static object Value(BinaryReader r)
    {
        byte type = r.ReadByte();
        if (type is 0xE7 or 0xA7 or 0xEF or 0xAF)
        {
            bool plp = r.ReadUInt16() == 0xFFFF;
            r.ReadBytes(5);
            var enc = type is 0xE7 or 0xEF ? Encoding.Unicode : Encoding.Latin1;
            if (!plp)
            {
                int n = r.ReadUInt16();
                return n == 0xFFFF ? DBNull.Value : enc.GetString(r.ReadBytes(n));
            }
            if (r.ReadUInt64() == ulong.MaxValue) return DBNull.Value;
            var text = new MemoryStream();
            for (int n; (n = r.ReadInt32()) != 0;) text.Write(r.ReadBytes(n));
            return enc.GetString(text.ToArray());
        }
        r.ReadByte();
        byte scale = type is 0x6A or 0x6C ? r.ReadBytes(2)[1] : (byte)0;
        int len = r.ReadByte();
        if (len == 0) return DBNull.Value;
        var b = r.ReadBytes(len);
        switch (type)
        {
            case 0x26: return len switch { 1 => b[0], 2 => BitConverter.ToInt16(b), 4 => BitConverter.ToInt32(b), _ => BitConverter.ToInt64(b) };
            case 0x68: return b[0] != 0 ? 1 : 0;
            case 0x24: return new Guid(b).ToString();
            case 0x6A or 0x6C:
                var magnitude = new byte[16];
                Array.Copy(b, 1, magnitude, 0, Math.Min(len - 1, 12));
                return (double)new decimal(BitConverter.ToInt32(magnitude), BitConverter.ToInt32(magnitude, 4), BitConverter.ToInt32(magnitude, 8), b[0] == 0, scale);
            case 0x6D: return len == 4 ? BitConverter.ToSingle(b) : BitConverter.ToDouble(b);
            case 0x6E: return (double)(len == 4 ? BitConverter.ToInt32(b) : (long)BitConverter.ToInt32(b) << 32 | BitConverter.ToUInt32(b, 4)) / 10000;
            case 0x6F:
                var date = len == 4
                    ? new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b)).AddMinutes(BitConverter.ToUInt16(b, 2))
                    : new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3));
                return date.ToString("yyyy-MM-dd HH:mm:ss.fff");
            default: throw new NotSupportedException("TDS type 0x" + type.ToString("X2"));
        }
    }

    void Execute(string sql, List<(string, object)> parameters, byte done)
    {
        if (sql.Trim().Length == 0) return;
        lock (Gate)
        {
            var w = W;
            using var cmd = db.CreateCommand();
            cmd.CommandText = sql;
            foreach (var (name, value) in parameters) cmd.Parameters.AddWithValue(name, value);
            ushort command = Regex.Match(sql, @"^\s*(\w+)").Groups[1].Value.ToUpperInvariant() switch
            { "SELECT" => 0xC1, "INSERT" => 0xC3, "DELETE" => 0xC4, "UPDATE" => 0xC5, _ => 0 };
            try
            {
                using var reader = cmd.ExecuteReader();
                bool results = false;
                do
                {
                    if (reader.FieldCount == 0) continue;
                    results = true;
                    long rows = Result(reader);
                    Done(done, 0x11, 0xC1, rows);
                } while (reader.NextResult());
                reader.Close();
                if (!results) Done(done, 0x11, command, Math.Max(reader.RecordsAffected, 0));
            }
            catch (SqliteException e)
            {
                var msg = e.Message;
                var server = Name("(local)");
                w.Write((byte)0xAA);
                w.Write((short)(4 + 1 + 1 + 2 + msg.Length * 2 + server.Length + 1 + 4));
                // Every SQLite constraint failure, whether unique, not-null or foreign-key, is
                // reported as error 2627 and every other failure as 50000 with severity 16,
                // whereas SQL Server gives each kind of failure its own number.
                w.Write(e.SqliteErrorCode == 19 ? 2627 : 50000);
                w.Write([1, 16]);
                w.Write((short)msg.Length);
                w.Write(Encoding.Unicode.GetBytes(msg));
                w.Write(server);
                w.Write((byte)0);
                w.Write(1);
                Done(done, 0x03, command, 0);
            }
        }
    }

    // Column metadata, in browse mode the tables and key columns, then the rows.
    long Result(SqliteDataReader reader)
    {
        var w = W;
        var schema = reader.GetSchemaTable().Rows.Cast<DataRow>().ToArray();
        var rows = new List<object[]>();
        while (!fmtOnly && reader.Read())
        {
            var row = new object[reader.FieldCount];
            reader.GetValues(row);
            rows.Add(row);
        }
        var types = new string[schema.Length];
        for (int i = 0; i < schema.Length; i++)
        {
            types[i] = schema[i]["IsExpression"] is true ? null : ((string)schema[i]["DataTypeName"]).ToLowerInvariant();
            var sample = rows.Select(row => row[i]).FirstOrDefault(v => v is not DBNull);
            // Types are picked by substring from SQLite's declared type names, and for expressions
            // from the first non-null value. SqlClient therefore sees only int, uniqueidentifier,
            // datetime, money, decimal or nvarchar, not the column's declared SQL Server type, and
            // decimal values are sent rescaled to four places.
            types[i] = types[i] switch
            {
                null when sample is long or double => "decimal",
                null => "nvarchar",
                var t when t.Contains("uniqueidentifier") => "uniqueidentifier",
                var t when t.Contains("date") => "datetime",
                var t when t.Contains("money") => "money",
                var t when t.Contains("int") => "int",
                var t when t.Contains("dec") || t.Contains("num") || t.Contains("real") || t.Contains("float") => "decimal",
                _ => "nvarchar",
            };
        }
        w.Write((byte)0x81);
        w.Write((short)schema.Length);
        for (int i = 0; i < schema.Length; i++)
        {
            w.Write(0);
            w.Write((short)(schema[i]["IsExpression"] is true ? 0x01 : 0x09));
            w.Write(types[i] switch
            {
                "int" => [0x26, 4],
                "uniqueidentifier" => [0x24, 16],
                "datetime" => [0x6F, 8],
                "money" => [0x6E, 8],
                "decimal" => [0x6A, 17, 38, 4],
                _ => (byte[])[0xE7, 0x40, 0x1F, .. Collation],
            });
            w.Write(Name(reader.GetName(i)));
        }
        if (browse)
        {
            var tables = schema.Select(c => c["BaseTableName"] as string).Where(t => !string.IsNullOrEmpty(t)).Distinct().ToList();
            var names = new MemoryStream();
            foreach (var t in tables)
            {
                names.WriteByte(1);
                names.Write(BitConverter.GetBytes((short)t.Length));
                names.Write(Encoding.Unicode.GetBytes(t));
            }
            w.Write((byte)0xA4);
            w.Write((short)names.Length);
            w.Write(names.ToArray());
            var info = new MemoryStream();
            for (int i = 0; i < schema.Length; i++)
            {
                int table = tables.IndexOf(schema[i]["BaseTableName"] as string) + 1;
                var baseName = schema[i]["BaseColumnName"] as string;
                bool renamed = table > 0 && baseName != reader.GetName(i);
                info.Write([(byte)(i + 1), (byte)table,
                    (byte)((table == 0 ? 0x04 : 0) | (schema[i]["IsKey"] is true ? 0x08 : 0) | (renamed ? 0x20 : 0))]);
                if (renamed) info.Write(Name(baseName));
            }
            w.Write((byte)0xA5);
            w.Write((short)info.Length);
            w.Write(info.ToArray());
        }
        foreach (var row in rows)
        {
            w.Write((byte)0xD1);
            for (int i = 0; i < row.Length; i++) Column(w, types[i], row[i]);
        }
        return rows.Count;
    }

    static void Column(BinaryWriter w, string type, object v)
    {
        if (v is DBNull)
        {
            if (type == "nvarchar") w.Write((ushort)0xFFFF); else w.Write((byte)0);
            return;
        }
        switch (type)
        {
            case "int":
                w.Write((byte)4);
                w.Write(Convert.ToInt32(v));
                break;
            case "uniqueidentifier":
                w.Write((byte)16);
                w.Write(Guid.Parse(v.ToString()).ToByteArray());
                break;
            case "datetime":
                var d = DateTime.Parse(v.ToString(), CultureInfo.InvariantCulture);
                w.Write((byte)8);
                w.Write((d.Date - new DateTime(1900, 1, 1)).Days);
                w.Write((uint)Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3));
                break;
            case "money":
                long m = (long)Math.Round(Convert.ToDecimal(v, CultureInfo.InvariantCulture) * 10000);
                w.Write((byte)8);
                w.Write((int)(m >> 32));
                w.Write((uint)m);
                break;
            case "decimal":
                var dec = Math.Round(Convert.ToDecimal(v, CultureInfo.InvariantCulture) * 10000);
                var bits = decimal.GetBits(dec);
                w.Write([17, (byte)(dec < 0 ? 0 : 1)]);
                w.Write(bits[0]);
                w.Write(bits[1]);
                w.Write(bits[2]);
                w.Write(0);
                break;
            default:
                var s = Encoding.Unicode.GetBytes(v.ToString());
                w.Write((ushort)s.Length);
                w.Write(s);
                break;
        }
    }
}
