// Stand-in for Microsoft SQL Server, the database server CodeLib reaches through
// System.Data.SqlClient. It listens on 127.0.0.1, speaks enough TDS 7.x for that client
// (prelogin without encryption, SQL login, batches, RPC with sp_executesql and sp_helpdb),
// keeps each database in a SQLite file <data>/<name>.sqlite and translates the T-SQL
// the program sends into SQLite SQL.
// Usage: SqlServer [--port 1433] [--data DIR] [--user sa] [--password PASSWORD]
using System.Collections.Concurrent;
using System.Globalization;
using System.Net;
using System.Net.Sockets;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

/// <summary>
/// Imitates a SQL Server instance for the program's SqlClient connections. Main accepts TCP clients
/// on the loopback address and runs each one on its own background thread through a Session. The
/// Session reads TDS messages and answers prelogin and login. It runs batches and RPCs by rewriting
/// the T-SQL for SQLite and executing it against one SQLite file per database in the data folder.
/// It then writes the results back as TDS tokens.
/// </summary>
static class Program
{
    public static string Data = "data", User = "sa", Password = "sa";

    static int Main(string[] args)
    {
        int port = 1433;
        for (int i = 0; i < args.Length; i += 2)
        {
            string v = i + 1 < args.Length ? args[i + 1] : null;
            switch (args[i])
            {
                case "--port": port = int.Parse(v); break;
                case "--data": Data = v; break;
                case "--user": User = v; break;
                case "--password": Password = v; break;
                default: Console.Error.WriteLine("usage: SqlServer [--port 1433] [--data DIR] [--user sa] [--password PASSWORD]"); return 2;
            }
        }
        Directory.CreateDirectory(Data);
        if (Db.Find("master") == null) File.WriteAllBytes(Path.Combine(Data, "master.sqlite"), Array.Empty<byte>());
        // Binds to the loopback address only, so only processes on this machine can connect; SQL
        // Server can also be set up to accept remote clients.
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        using var term = PosixSignalRegistration.Create(PosixSignal.SIGTERM, c => { c.Cancel = true; listener.Stop(); });
        using var intr = PosixSignalRegistration.Create(PosixSignal.SIGINT, c => { c.Cancel = true; listener.Stop(); });
        Console.WriteLine($"SqlServer stand-in ready on 127.0.0.1:{port}");
        try
        {
            while (true)
            {
                var client = listener.AcceptTcpClient();
                new Thread(() => new Session(client).Run()) { IsBackground = true }.Start();
            }
        }
        catch (SocketException) { }
        catch (ObjectDisposedException) { }
        return 0;
    }
}

static class Db
{
    public static string Find(string name) => All().FirstOrDefault(f => string.Equals(Path.GetFileNameWithoutExtension(f), name, StringComparison.OrdinalIgnoreCase));

    // master first, then the others by name; the position is the dbid.
    public static List<string> All() => Directory.GetFiles(Program.Data, "*.sqlite")
        .OrderBy(f => Path.GetFileNameWithoutExtension(f).Equals("master", StringComparison.OrdinalIgnoreCase) ? 0 : 1)
        .ThenBy(f => f, StringComparer.OrdinalIgnoreCase).ToList();
}

class TsqlError : Exception
{
    public int Number;
    public TsqlError(int number, string message) : base(message) { Number = number; }
}

// A token of T-SQL. K: s string, i identifier or word (Q: was [quoted]), n number, x hex, v @variable,
// g @@global, o operator or punctuation, r raw SQLite text.
class Tok
{
    public char K; public string T; public bool Q;
    public Tok(char k, string t, bool q = false) { K = k; T = t; Q = q; }
}

// TDS type info of a column or parameter.
class TypeInfo
{
    public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 }; // SQL_Latin1_General_CP1_CI_AS
    public byte Type; public int Len; public byte[] Coll = Collation; public byte Prec, Scale;
    public static TypeInfo Int => new() { Type = 0x26, Len = 4 };
    public static TypeInfo BigInt => new() { Type = 0x26, Len = 8 };
    public static TypeInfo Bit => new() { Type = 0x68, Len = 1 };
    public static TypeInfo Float => new() { Type = 0x6D, Len = 8 };
    public static TypeInfo DateTime => new() { Type = 0x6F, Len = 8 };
    public static TypeInfo NVarChar => new() { Type = 0xE7, Len = 8000 };
    public static TypeInfo NText => new() { Type = 0x63, Len = 0x7FFFFFFF };
    public static TypeInfo Image => new() { Type = 0x22, Len = 0x7FFFFFFF };
}

class TdsWriter : MemoryStream
{
    public void B(int b) => WriteByte((byte)b);
    public void U16(int v) { B(v); B(v >> 8); }
    public void I32(int v) => Bytes(BitConverter.GetBytes(v));
    public void I64(long v) => Bytes(BitConverter.GetBytes(v));
    public void Bytes(byte[] b) => Write(b, 0, b.Length);
    public void BVarChar(string s) { B(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public void USVarChar(string s) { U16(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
}

class Session
{
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    static readonly StringComparison OIC = StringComparison.OrdinalIgnoreCase;
    static readonly Regex TokRx = new(@"\s+|--[^\n]*|/\*[\s\S]*?\*/|(?<s>[Nn]?'(?:[^']|'')*')|(?<q>\[(?:[^\]]|\]\])*\]|""(?:[^""]|"""")*"")|(?<x>0[xX][0-9a-fA-F]*)|(?<n>\d+(?:\.\d+)?(?:[eE][-+]?\d+)?)|(?<g>@@\w+)|(?<v>@\w+)|(?<i>[\p{L}_#][\p{L}\p{N}_$#]*)|(?<o><>|!=|<=|>=|\|\||.)", RegexOptions.Compiled);
    static readonly Regex DateRx = new(@"^\s*(\d{1,4})[-/.](\d{1,2})[-/.](\d{1,4})(?:[ T]+(\d{1,2}):(\d{2})(?::(\d{2})(?:\.(\d{1,7}))?)?\s*([AaPp][Mm])?)?\s*$", RegexOptions.Compiled);
    static readonly ConcurrentDictionary<string, Regex> LikeCache = new();
    const string Now = "(strftime('%Y-%m-%d %H:%M:%f','now','localtime'))";

    readonly TcpClient client;
    readonly NetworkStream ns;
    int packetSize = 4096;
    byte packetId;
    SqliteConnection db;
    string dbName, loginDb;
    object identity = DBNull.Value;          // @@IDENTITY and SCOPE_IDENTITY() of this connection
    string dateFormat = "mdy";                // SET DATEFORMAT
    Dictionary<string, object> vars;          // parameters and variables of the running request
    TdsWriter o;                              // the response being built
    bool inProc;                              // statements run inside an RPC (DONEINPROC)

    public Session(TcpClient c) { client = c; ns = c.GetStream(); }

    byte StmtDone => (byte)(inProc ? 0xFF : 0xFD);

    // ---------------------------------------------------------------- transport

    bool ReadFull(byte[] b)
    {
        for (int n = 0, r; n < b.Length; n += r)
            if ((r = ns.Read(b, n, b.Length - n)) <= 0) return false;
        return true;
    }

    byte[] ReadMessage(out byte type, out byte status)
    {
        var ms = new MemoryStream();
        var h = new byte[8];
        type = 0; status = 0;
        while (true)
        {
            if (!ReadFull(h)) return null;
            if (ms.Length == 0) status = h[1];
            type = h[0];
            var body = new byte[((h[2] << 8) | h[3]) - 8];
            if (!ReadFull(body)) return null;
            ms.Write(body, 0, body.Length);
            if ((h[1] & 1) != 0) return ms.ToArray();
        }
    }

    void Send(byte[] data)
    {
        int max = packetSize - 8, off = 0;
        do
        {
            int n = Math.Min(max, data.Length - off);
            var p = new byte[n + 8];
            p[0] = 4; p[1] = (byte)(off + n >= data.Length ? 1 : 0);
            p[2] = (byte)((n + 8) >> 8); p[3] = (byte)(n + 8); p[5] = 51; p[6] = ++packetId;
            Buffer.BlockCopy(data, off, p, 8, n);
            ns.Write(p, 0, p.Length);
            off += n;
        } while (off < data.Length);
    }

    public void Run()
    {
        try
        {
            using (client)
            {
                while (true)
                {
                    var data = ReadMessage(out byte type, out byte status);
                    if (data == null) break;
                    o = new TdsWriter();
                    if ((status & 0x18) != 0) Reset();
                    bool keep = true;
                    switch (type)
                    {
                        case 18: PreLogin(); break;
                        case 16: keep = Login(data); break;
                        case 1: Batch(data); break;
                        case 3: Rpc(data); break;
                        case 6: Done(0xFD, 0x20, 0, 0); break;
                        default: Done(0xFD, 0, 0, 0); break;
                    }
                    Send(o.ToArray());
                    if (!keep) break;
                }
            }
        }
        catch (IOException) { }
        catch (SocketException) { }
        catch (ObjectDisposedException) { }
        catch (Exception e) { Console.Error.WriteLine(e); }
        finally { db?.Dispose(); }
    }

    // A pooled connection taken again: back to the login database and a fresh session state.
    void Reset()
    {
        string old = dbName;
        if (!old.Equals(loginDb, OIC) && Open(loginDb)) Env(1, dbName, old);
        // Only the database, the identity and the date format go back to their defaults here. SQL
        // Server's connection reset also drops temporary tables and restores the other SET
        // options, while here any SQLite temp table on a connection that stays open outlasts the
        // reset.
        identity = DBNull.Value;
        dateFormat = "mdy";
        var b = new TdsWriter(); b.B(18); b.B(0); b.B(0); Token(0xE3, b);
    }

    // ---------------------------------------------------------------- tokens written

    void Token(byte type, TdsWriter body) { o.B(type); o.U16((int)body.Length); o.Bytes(body.ToArray()); }

    void Done(byte tok, int status, int cmd, long count) { o.B(tok); o.U16(status); o.U16(cmd); o.I64(count); }

    void Env(int type, string nv, string ov) { var b = new TdsWriter(); b.B(type); b.BVarChar(nv); b.BVarChar(ov); Token(0xE3, b); }

    void Error(int number, int cls, string msg)
    {
        var b = new TdsWriter();
        b.I32(number); b.B(1); b.B(cls); b.USVarChar(msg); b.BVarChar("CODELIB-SQL"); b.BVarChar(""); b.I32(1);
        Token(0xAA, b);
    }

    void PreLogin()
    {
        // The encryption option is answered with 2, encryption not supported, so the session stays
        // unencrypted; SQL Server itself can negotiate TLS at this step.
        byte[][] opts = { new byte[] { 10, 50, 0x06, 0x40, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[] { 0 } };
        byte[] ids = { 0, 1, 2, 4 };
        int off = opts.Length * 5 + 1;
        for (int i = 0; i < opts.Length; i++)
        {
            o.B(ids[i]); o.B(off >> 8); o.B(off); o.B(0); o.B(opts[i].Length);
            off += opts[i].Length;
        }
        o.B(0xFF);
        foreach (var x in opts) o.Bytes(x);
    }

    bool Login(byte[] d)
    {
        uint ver = BitConverter.ToUInt32(d, 4);
        int size = BitConverter.ToInt32(d, 8);
        string Str(int at) => Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, at), BitConverter.ToUInt16(d, at + 2) * 2);
        string user = Str(40), database = Str(68);
        var pw = new byte[BitConverter.ToUInt16(d, 46) * 2];
        for (int i = 0; i < pw.Length; i++)
        {
            int b = d[BitConverter.ToUInt16(d, 44) + i] ^ 0xA5;
            pw[i] = (byte)((b << 4) | (b >> 4));
        }
        // Integrated (Windows) authentication, which SQL Server accepts, is always refused here.
        // Only the single SQL login given on the command line can log in.
        if ((d[25] & 0x80) != 0)
        {
            Error(18452, 14, "Login failed. The login is from an untrusted domain and cannot be used with Integrated authentication.");
            Done(0xFD, 2, 0, 0);
            return false;
        }
        if (!user.Equals(Program.User, OIC) || Encoding.Unicode.GetString(pw) != Program.Password)
        {
            Error(18456, 14, $"Login failed for user '{user}'.");
            Done(0xFD, 2, 0, 0);
            return false;
        }
        if (database == "") database = "master";
        if (!Open(database))
        {
            Error(4060, 11, $"Cannot open database \"{database}\" requested by the login. The login failed.");
            Error(18456, 14, $"Login failed for user '{user}'.");
            Done(0xFD, 2, 0, 0);
            return false;
        }
        if (size >= 512 && size <= 32767) packetSize = size;
        loginDb = dbName;
        Env(1, dbName, "master");
        Env(2, "us_english", "");
        var c = new TdsWriter(); c.B(7); c.B(5); c.Bytes(TypeInfo.Collation); c.B(0); Token(0xE3, c);
        var a = new TdsWriter();
        a.B(1); a.B((int)(ver >> 24)); a.B((int)(ver >> 16)); a.B((int)(ver >> 8)); a.B((int)ver);
        a.BVarChar("Microsoft SQL Server"); a.B(10); a.B(50); a.B(6); a.B(0x40);
        Token(0xAD, a);
        Env(4, packetSize.ToString(Inv), packetSize.ToString(Inv));
        Done(0xFD, 0, 0, 0);
        return true;
    }

    // ---------------------------------------------------------------- requests

    void Batch(byte[] d)
    {
        int h = BitConverter.ToInt32(d, 0);
        if (h < 4 || h > d.Length) h = 0; // no ALL_HEADERS (older TDS)
        vars = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        inProc = false;
        bool ok = RunSql(Encoding.Unicode.GetString(d, h, d.Length - h));
        Done(0xFD, ok ? 0 : 2, 0, 0);
    }

    void Rpc(byte[] d)
    {
        var r = new BinaryReader(new MemoryStream(d));
        r.ReadBytes(r.ReadInt32() - 4);
        int nl = r.ReadUInt16();
        // Of the well-known procedure IDs, only 10 (sp_executesql) is recognised; any other ID
        // becomes the name "?" and then fails as an unknown procedure.
        string proc = nl == 0xFFFF ? (r.ReadUInt16() == 10 ? "sp_executesql" : "?") : Encoding.Unicode.GetString(r.ReadBytes(nl * 2));
        proc = proc.Split('.').Last().Trim('[', ']');
        r.ReadUInt16();
        var ps = new List<(string name, byte status, TypeInfo type, object value)>();
        while (r.BaseStream.Position < d.Length)
        {
            string name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2));
            byte status = r.ReadByte();
            var t = ReadTypeInfo(r);
            ps.Add((name, status, t, ReadValue(r, t)));
        }
        vars = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        inProc = true;
        bool ok = true;
        if (proc.Equals("sp_executesql", OIC) && ps.Count > 0)
        {
            foreach (var p in ps.Skip(2)) vars[p.name] = p.value;
            ok = RunSql(Convert.ToString(ps[0].value, Inv));
        }
        else if (proc.Equals("sp_helpdb", OIC))
            ok = Guard(() => HelpDb(ps.Count > 0 && ps[0].value is string s ? s : null));
        else
        {
            // Only sp_executesql and sp_helpdb run. Every other procedure, the system ones
            // included, fails with error 2812, where SQL Server would run it.
            Error(2812, 16, $"Could not find stored procedure '{proc}'.");
            ok = false;
        }
        if (ok)
        {
            o.B(0x79); o.I32(0);
            for (int i = 0; i < ps.Count; i++)
            {
                if ((ps[i].status & 1) == 0) continue;
                o.B(0xAC); o.U16(i); o.BVarChar(ps[i].name); o.B(1); o.I32(0); o.U16(1);
                WriteTypeInfo(ps[i].type, false);
                WriteValue(ps[i].type, vars.GetValueOrDefault(ps[i].name));
            }
        }
        Done(0xFE, ok ? 0 : 2, 0, 0);
    }

    bool RunSql(string sql)
    {
        foreach (var st in Split(Tokenize(sql)))
            if (!Guard(() => Statement(st))) return false;
        return true;
    }

    bool Guard(Action a)
    {
        try { a(); return true; }
        catch (Exception e)
        {
            var (n, m) = e switch
            {
                TsqlError t => (t.Number, t.Message),
                SqliteException s => MapError(s),
                _ => (50000, e.Message)
            };
            if (!(e is TsqlError || e is SqliteException)) Console.Error.WriteLine(e);
            // Every statement error is sent with severity 16, whatever severity SQL Server would
            // give the same error.
            Error(n, 16, m);
            Done(StmtDone, 3, 0, 0);
            return false;
        }
    }

    static (int, string) MapError(SqliteException e)
    {
        var m = Regex.Match(e.Message, @"^SQLite Error \d+: '(.*)'\.?$", RegexOptions.Singleline);
        string s = m.Success ? m.Groups[1].Value : e.Message;
        Match x;
        if ((x = Regex.Match(s, @"^no such table: (?:\w+\.)?(.+)")).Success) return (208, $"Invalid object name '{x.Groups[1].Value}'.");
        if ((x = Regex.Match(s, @"^no such column: (.+)")).Success) return (207, $"Invalid column name '{x.Groups[1].Value}'.");
        if ((x = Regex.Match(s, @"^(?:table|index) ""?(.+?)""? already exists")).Success) return (2714, $"There is already an object named '{x.Groups[1].Value}' in the database.");
        // Every SQLite UNIQUE failure is reported as a primary key violation, 2627, even when a
        // unique index caused it; SQL Server gives 2601 in that case.
        if ((x = Regex.Match(s, @"^UNIQUE constraint failed: (\w+)")).Success) return (2627, $"Violation of PRIMARY KEY constraint. Cannot insert duplicate key in object 'dbo.{x.Groups[1].Value}'.");
        if (s.StartsWith("FOREIGN KEY constraint failed")) return (547, "The statement conflicted with a FOREIGN KEY constraint.");
        if ((x = Regex.Match(s, @"^NOT NULL constraint failed: (\w+)\.(\w+)")).Success) return (515, $"Cannot insert the value NULL into column '{x.Groups[2].Value}', table '{x.Groups[1].Value}'; column does not allow nulls. INSERT fails.");
        if (s.StartsWith("Conversion failed")) return (241, s);
        if ((x = Regex.Match(s, @"^near ""(.*)"": syntax error")).Success) return (102, $"Incorrect syntax near '{x.Groups[1].Value}'.");
        return (102, s);
    }

    // ---------------------------------------------------------------- statements

    static List<Tok> Tokenize(string sql)
    {
        var r = new List<Tok>();
        foreach (Match m in TokRx.Matches(sql))
        {
            string v = m.Value;
            if (m.Groups["s"].Success) r.Add(new Tok('s', v.Substring(v.IndexOf('\'') + 1, v.Length - v.IndexOf('\'') - 2).Replace("''", "'")));
            else if (m.Groups["q"].Success) r.Add(new Tok('i', v[0] == '[' ? v[1..^1].Replace("]]", "]") : v[1..^1].Replace("\"\"", "\""), true));
            else if (m.Groups["x"].Success) r.Add(new Tok('x', v));
            else if (m.Groups["n"].Success) r.Add(new Tok('n', v));
            else if (m.Groups["g"].Success) r.Add(new Tok('g', v));
            else if (m.Groups["v"].Success) r.Add(new Tok('v', v));
            else if (m.Groups["i"].Success) r.Add(new Tok('i', v));
            else if (m.Groups["o"].Success) r.Add(new Tok('o', v));
        }
        return r;
    }

    static List<List<Tok>> Split(List<Tok> t)
    {
        var r = new List<List<Tok>> { new() };
        foreach (var k in t)
            if (Op(k, ";")) r.Add(new());
            else r[^1].Add(k);
        return r.Where(x => x.Count > 0).ToList();
    }

    static bool Is(Tok t, string kw) => t != null && t.K == 'i' && t.T.Equals(kw, StringComparison.OrdinalIgnoreCase);
    static bool Op(Tok t, string s) => t != null && t.K == 'o' && t.T == s;
    static Tok At(List<Tok> t, int i) => i >= 0 && i < t.Count ? t[i] : null;
    static Tok Raw(string s) => new('r', s);
    static string Q(string id) => "\"" + id.Replace("\"", "\"\"") + "\"";

    static string Emit(IEnumerable<Tok> t) => string.Join(" ", t.Select(k => k.K switch
    {
        's' => "'" + k.T.Replace("'", "''") + "'",
        'i' => k.Q ? Q(k.T) : k.T,
        'x' => "X'" + (k.T.Length % 2 == 1 ? "0" : "") + k.T[2..] + "'",
        'v' => k.T.ToLowerInvariant(),
        _ => k.T
    }));

    // Rewrites the T-SQL spellings that SQLite reads otherwise.
    List<Tok> Translate(List<Tok> t)
    {
        var r = new List<Tok>();
        string top = null;
        for (int i = 0; i < t.Count; i++)
        {
            var k = t[i];
            bool call = Op(At(t, i + 1), "(");
            // SELECT TOP n ... becomes SELECT ... LIMIT n.
            if (Is(k, "TOP") && i == 1 && Is(t[0], "SELECT") && At(t, i + 1)?.K == 'n') { top = t[++i].T; continue; }
            bool empty = call && Op(At(t, i + 2), ")");
            if (Is(k, "GETDATE") && empty) { r.Add(Raw(Now)); i += 2; }
            else if ((k.K == 'g' && k.T.Equals("@@IDENTITY", OIC)) || (Is(k, "SCOPE_IDENTITY") && empty))
            {
                r.Add(Raw(identity is DBNull ? "NULL" : Convert.ToString(identity, Inv)));
                if (k.K == 'i') i += 2;
            }
            else if (Is(k, "TEXTPTR") && call) { r.AddRange(new[] { Raw("tsql_textptr"), t[i + 1], Raw("rowid"), new Tok('o', ",") }); i++; }
            else if (Op(k, "+") && (At(r, r.Count - 1)?.K == 's' || At(t, i + 1)?.K == 's')) r.Add(Raw("||"));
            else if (Is(k, "dbo") && Op(At(t, i + 1), "."))
            {
                if (r.Count >= 2 && Op(r[^1], ".") && r[^2].K == 'i') r.RemoveRange(r.Count - 2, 2);
                i++;
            }
            else if (Is(k, "COLLATE") && !k.Q && i + 1 < t.Count) { r.Add(k); r.Add(Raw("NOCASE")); i++; }
            else if (k.K == 's' && DateRx.Match(k.T) is { Success: true } m && m.Groups[4].Success && ParseDate(k.T) is DateTime dt) r.Add(new Tok('s', Canon(dt)));
            else r.Add(k);
        }
        if (r.Count > 1 && Is(r[0], "INSERT") && !Is(r[1], "INTO")) r.Insert(1, Raw("INTO"));
        if (top != null) r.Add(Raw("LIMIT " + top));
        return r;
    }

    void Statement(List<Tok> t)
    {
        string k0 = At(t, 0)?.T.ToUpperInvariant(), k1 = At(t, 1)?.T.ToUpperInvariant();
        if (k0 == "USE")
        {
            string old = dbName, name = t[1].T;
            if (!Open(name)) throw new TsqlError(911, $"Database '{name}' does not exist. Make sure that the name is entered correctly.");
            Env(1, dbName, old);
            Done(StmtDone, 1, 0, 0);
        }
        else if (k0 == "SET")
        {
            // Only SET DATEFORMAT changes anything. Other options such as NOCOUNT are accepted and
            // ignored, so row counts are still sent where SQL Server would omit them.
            if (k1 == "DATEFORMAT") dateFormat = t[2].T.ToLowerInvariant();
            Done(StmtDone, 1, 0, 0);
        }
        else if (k0 == "CREATE" && k1 == "DATABASE")
        {
            string name = t[2].T;
            if (Db.Find(name) != null) throw new TsqlError(1801, $"Database '{name}' already exists. Choose a different database name.");
            if (name.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0) throw new TsqlError(102, $"Incorrect syntax near '{name}'.");
            File.WriteAllBytes(Path.Combine(Program.Data, name + ".sqlite"), Array.Empty<byte>());
            Done(StmtDone, 1, 0, 0);
        }
        else if (k0 == "UPDATETEXT") UpdateText(t);
        else if (k0 == "READTEXT") ReadText(t);
        else
        {
            var x = Translate(t);
            if (k0 == "CREATE" && k1 == "TABLE") CreateTable(x);
            else if (k0 == "ALTER" && Is(At(x, 3), "ADD") && Is(At(x, 4), "CONSTRAINT")) AddConstraint(x);
            else if (k0 == "SELECT" && At(t, 1)?.K == 'v' && Op(At(t, 2), "=")) AssignSelect(x);
            else General(x);
        }
    }

    SqliteCommand Cmd(List<Tok> t)
    {
        var c = db.CreateCommand();
        c.CommandText = Emit(t);
        foreach (var name in t.Where(k => k.K == 'v').Select(k => k.T.ToLowerInvariant()).Distinct())
        {
            if (!vars.TryGetValue(name, out var v)) throw new TsqlError(137, $"Must declare the scalar variable \"{name}\".");
            // Decimal values are bound as double, so they lose the exact scale that a SQL Server
            // decimal keeps; a bool is bound as 1 or 0.
            c.Parameters.AddWithValue(name, v switch { null => DBNull.Value, bool b => b ? 1L : 0L, decimal m => (double)m, _ => v });
        }
        return c;
    }

    object Scalar(string sql, params object[] a)
    {
        using var c = db.CreateCommand();
        c.CommandText = sql;
        for (int i = 0; i < a.Length; i++) c.Parameters.AddWithValue("$" + (char)('a' + i), a[i] ?? DBNull.Value);
        return c.ExecuteScalar();
    }

    void General(List<Tok> t)
    {
        string kw = t[0].T.ToUpperInvariant();
        if (t.Any(k => Is(k, "sysdatabases"))) RefreshSysDatabases();
        using var c = Cmd(t);
        using var r = c.ExecuteReader();
        if (r.FieldCount > 0) { WriteRows(ReadSet(r, out var rows), rows); return; }
        int cmd = kw switch { "INSERT" => 0xC3, "DELETE" => 0xC4, "UPDATE" => 0xC5, _ => 0 };
        int n = r.RecordsAffected;
        r.Dispose();
        Done(StmtDone, cmd != 0 ? 0x11 : 1, cmd, cmd != 0 ? n : 0);
        if (kw == "INSERT")
        {
            var sql = Scalar("SELECT sql FROM sqlite_master WHERE type='table' AND name=$a COLLATE NOCASE", t[2].T) as string;
            identity = n > 0 && sql != null && sql.Contains("AUTOINCREMENT", OIC) ? Scalar("SELECT last_insert_rowid()") : DBNull.Value;
        }
    }

    // SELECT @a = expr, @b = expr [FROM ...]: assigns the values of the last row, returns no rows.
    void AssignSelect(List<Tok> t)
    {
        var targets = new List<string>();
        var sel = new List<Tok> { t[0] };
        int i = 1, depth = 0;
        for (; i < t.Count && !(depth == 0 && Is(t[i], "FROM")); i++)
        {
            if (depth == 0 && (i == 1 || Op(t[i - 1], ",")) && t[i].K == 'v' && Op(At(t, i + 1), "=")) { targets.Add(t[i].T); i++; continue; }
            if (Op(t[i], "(")) depth++;
            if (Op(t[i], ")")) depth--;
            sel.Add(t[i]);
        }
        sel.AddRange(t.Skip(i));
        using var c = Cmd(sel);
        using var r = c.ExecuteReader();
        int n = 0;
        for (; r.Read(); n++)
            for (int j = 0; j < targets.Count; j++) vars[targets[j]] = r.GetValue(j);
        Done(StmtDone, 0x11, 0xC1, n);
    }

    void CreateTable(List<Tok> t)
    {
        int open = t.FindIndex(k => Op(k, "(")), depth = 0, close = open;
        for (; close < t.Count; close++)
        {
            if (Op(t[close], "(")) depth++;
            if (Op(t[close], ")") && --depth == 0) break;
        }
        var defs = new List<List<Tok>> { new() };
        depth = 0;
        for (int i = open + 1; i < close; i++)
        {
            if (Op(t[i], "(")) depth++;
            if (Op(t[i], ")")) depth--;
            if (depth == 0 && Op(t[i], ",")) defs.Add(new());
            else defs[^1].Add(t[i]);
        }
        var outDefs = new List<string>();
        foreach (var def in defs.Where(d => d.Count > 0))
        {
            bool column = !new[] { "CONSTRAINT", "PRIMARY", "FOREIGN", "UNIQUE", "CHECK" }.Any(k => Is(def[0], k));
            bool ident = def.Any(k => Is(k, "IDENTITY"));
            var d = new List<Tok>();
            for (int j = 0; j < def.Count; j++)
            {
                if (Is(def[j], "IDENTITY"))
                {
                    if (Op(At(def, j + 1), "(")) while (!Op(def[j], ")")) j++;
                }
                else if (ident && Is(def[j], "PRIMARY") && Is(At(def, j + 1), "KEY")) j++;
                else if (Is(def[j], "CLUSTERED") || Is(def[j], "NONCLUSTERED")) { }
                else if (column && j == 1) d.Add(Raw(ident ? "INTEGER PRIMARY KEY AUTOINCREMENT" : def[j].T));
                else d.Add(def[j]);
            }
            // SQLite's NOCASE folds only ASCII letters, so accented letters still compare
            // case-sensitively. That is unlike the SQL_Latin1_General_CP1_CI_AS collation reported
            // to the client at login.
            if (column && def.Count > 1 && Regex.IsMatch(def[1].T, "char|text", RegexOptions.IgnoreCase) && !def.Any(k => Is(k, "COLLATE")))
                d.Add(Raw("COLLATE NOCASE"));
            outDefs.Add(Emit(d));
        }
        string table = t[open - 1].T;
        using (var c = db.CreateCommand())
        {
            c.CommandText = Emit(t.Take(open)) + " (" + string.Join(", ", outDefs) + ")";
            c.ExecuteNonQuery();
        }
        // datetime columns keep one text form, so '2024/01/02 10:00:00' and GETDATE() compare alike.
        using (var c = db.CreateCommand())
        {
            c.CommandText = "SELECT name FROM pragma_table_info($a) WHERE type LIKE 'datetime%' OR type LIKE 'smalldatetime%'";
            c.Parameters.AddWithValue("$a", table);
            var cols = new List<string>();
            using (var r = c.ExecuteReader()) while (r.Read()) cols.Add(r.GetString(0));
            foreach (var col in cols)
                foreach (var (sfx, when) in new[] { ("i", "INSERT"), ("u", "UPDATE OF " + Q(col)) })
                {
                    c.CommandText = $"CREATE TRIGGER {Q($"dt_{table}_{col}_{sfx}")} AFTER {when} ON {Q(table)} BEGIN UPDATE {Q(table)} SET {Q(col)} = tsql_dt({Q(col)}) WHERE rowid = NEW.rowid; END";
                    c.Parameters.Clear();
                    c.ExecuteNonQuery();
                }
        }
        Done(StmtDone, 1, 0, 0);
    }

    // ALTER TABLE t ADD CONSTRAINT ...: SQLite has no such statement, so the constraint is written
    // into the stored table definition.
    void AddConstraint(List<Tok> t)
    {
        string table = t[2].T;
        var sql = Scalar("SELECT sql FROM sqlite_master WHERE type='table' AND name=$a COLLATE NOCASE", table) as string
            ?? throw new TsqlError(4902, $"Cannot find the object \"{table}\" because it does not exist or you do not have permissions.");
        int k = sql.LastIndexOf(')');
        sql = sql[..k] + ", " + Emit(t.Skip(4)) + sql[k..];
        long v = (long)Scalar("PRAGMA schema_version");
        Scalar("PRAGMA writable_schema=ON");
        Scalar("UPDATE sqlite_master SET sql=$a WHERE type='table' AND name=$b COLLATE NOCASE", sql, table);
        Scalar($"PRAGMA schema_version={v + 1}");
        Scalar("PRAGMA writable_schema=OFF");
        Done(StmtDone, 1, 0, 0);
    }

    object Val(Tok k)
    {
        if (k.K == 'v') return vars.TryGetValue(k.T, out var v) ? v : throw new TsqlError(137, $"Must declare the scalar variable \"{k.T}\".");
        if (k.K == 'n') return long.Parse(k.T, Inv);
        if (k.K == 'x') return Convert.FromHexString((k.T.Length % 2 == 1 ? "0" : "") + k.T[2..]);
        if (k.K == 's') return k.T;
        return null; // NULL
    }

    // The row a TEXTPTR value points at, and the blob stored there.
    byte[] Blob(string table, string col, object ptr, out long rowid)
    {
        if (ptr is not byte[] p || p.Length < 8) throw new TsqlError(7133, "NULL textptr (text, ntext, or image pointer) passed to UpdateText or ReadText function.");
        rowid = BitConverter.ToInt64(p, 0);
        var v = Scalar($"SELECT {Q(col)} FROM {Q(table)} WHERE rowid=$a", rowid);
        if (v == null) throw new TsqlError(7123, "Invalid text, ntext, or image pointer value.");
        return v as byte[] ?? (v is string s ? Encoding.Unicode.GetBytes(s) : Array.Empty<byte>());
    }

    // UPDATETEXT table.column pointer offset delete_length [WITH LOG] [data]
    void UpdateText(List<Tok> t)
    {
        string table = t[1].T, col = t[3].T;
        int p = 5;
        var old = Blob(table, col, Val(t[4]), out long rowid);
        long off = Val(t[p++]) is object a ? Convert.ToInt64(a) : old.Length;
        object dl = Val(t[p++]);
        if (Is(At(t, p), "WITH")) p += 2;
        var data = p < t.Count ? Val(t[p]) switch { byte[] b => b, string s => Encoding.Unicode.GetBytes(s), _ => Array.Empty<byte>() } : Array.Empty<byte>();
        long del = dl == null ? old.Length - off : Convert.ToInt64(dl);
        if (off < 0 || off > old.Length || off + del > old.Length)
            throw new TsqlError(7124, $"The offset and length specified in the UPDATETEXT statement is greater than the actual data length of {old.Length}.");
        var n = new byte[old.Length - del + data.Length];
        Buffer.BlockCopy(old, 0, n, 0, (int)off);
        Buffer.BlockCopy(data, 0, n, (int)off, data.Length);
        Buffer.BlockCopy(old, (int)(off + del), n, (int)off + data.Length, (int)(old.Length - off - del));
        Scalar($"UPDATE {Q(table)} SET {Q(col)}=$a WHERE rowid=$b", n, rowid);
        Done(StmtDone, 1, 0, 0);
    }

    // READTEXT table.column pointer offset size [HOLDLOCK]
    void ReadText(List<Tok> t)
    {
        string table = t[1].T, col = t[3].T;
        var b = Blob(table, col, Val(t[4]), out _);
        long off = Convert.ToInt64(Val(t[5])), size = Convert.ToInt64(Val(t[6]));
        if (off < 0 || off > b.Length || off + size > b.Length)
            throw new TsqlError(7124, $"The offset and length specified in the READTEXT statement is greater than the actual data length of {b.Length}.");
        if (size == 0) size = b.Length - off;
        WriteRows(new[] { (col, TypeInfo.Image) }, new List<object[]> { new object[] { b.AsSpan((int)off, (int)size).ToArray() } });
    }

    void HelpDb(string name)
    {
        var all = Db.All();
        // Given a name, SQL Server's sp_helpdb also returns a second result set listing the
        // database files. Here only the summary rows come back, with status and compatibility
        // level fixed, and the owner is always the configured login.
        var files = name == null ? all : all.Where(f => Path.GetFileNameWithoutExtension(f).Equals(name, OIC)).ToList();
        if (files.Count == 0) throw new TsqlError(15010, $"The database '{name}' does not exist. Supply a valid database name. To see available databases, use sys.databases.");
        var rows = files.Select(f =>
        {
            var fi = new FileInfo(f);
            var c = fi.CreationTime;
            return new object[] {
                Path.GetFileNameWithoutExtension(f),
                (fi.Length / 1048576.0).ToString("0.00", Inv).PadLeft(10) + " MB",
                Program.User, (long)(all.IndexOf(f) + 1),
                c.ToString("MMM", Inv) + " " + c.Day.ToString(Inv).PadLeft(2) + " " + c.Year.ToString(Inv),
                "Status=ONLINE, Updateability=READ_WRITE, UserAccess=MULTI_USER, Recovery=SIMPLE, Collation=SQL_Latin1_General_CP1_CI_AS",
                100L };
        }).ToList();
        WriteRows(new[] { ("name", TypeInfo.NVarChar), ("db_size", TypeInfo.NVarChar), ("owner", TypeInfo.NVarChar), ("dbid", TypeInfo.Int), ("created", TypeInfo.NVarChar), ("status", TypeInfo.NVarChar), ("compatibility_level", TypeInfo.Int) }, rows);
    }

    void RefreshSysDatabases()
    {
        // This sysdatabases holds only five columns, with cmptlevel fixed at 100, whereas SQL
        // Server's sysdatabases view has many more.
        Scalar("CREATE TEMP TABLE IF NOT EXISTS sysdatabases (name nvarchar(128) COLLATE NOCASE, dbid int, crdate datetime, cmptlevel int, filename nvarchar(260))");
        Scalar("DELETE FROM temp.sysdatabases");
        var all = Db.All();
        foreach (var f in all)
            Scalar("INSERT INTO temp.sysdatabases VALUES ($a, $b, $c, 100, $d)", Path.GetFileNameWithoutExtension(f), all.IndexOf(f) + 1, Canon(File.GetCreationTime(f)), Path.GetFullPath(f));
    }

    // ---------------------------------------------------------------- SQLite connection

    bool Open(string name)
    {
        var path = Db.Find(name);
        if (path == null) return false;
        var c = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = path, Pooling = false }.ToString());
        c.Open();
        c.CreateFunction("like", (object p, object v) => p is DBNull || v is DBNull ? (object)DBNull.Value : Like(Convert.ToString(p, Inv)).IsMatch(Convert.ToString(v, Inv)) ? 1L : 0L);
        c.CreateFunction("datalength", (object v) => v switch { byte[] b => (object)(long)b.Length, string s => (long)s.Length * 2, long or double => 8L, _ => DBNull.Value });
        c.CreateFunction("tsql_textptr", (object rowid, object v) => v is DBNull ? (object)DBNull.Value : BitConverter.GetBytes(Convert.ToInt64(rowid)).Concat(new byte[8]).ToArray());
        c.CreateFunction("tsql_dt", (object v) => v is string s ? (ParseDate(s) is DateTime d ? Canon(d) : throw new InvalidOperationException("Conversion failed when converting date and/or time from character string.")) : v);
        using (var cmd = c.CreateCommand()) { cmd.CommandText = "PRAGMA foreign_keys=ON"; cmd.ExecuteNonQuery(); }
        db?.Dispose();
        db = c;
        dbName = Path.GetFileNameWithoutExtension(path);
        return true;
    }

    // T-SQL LIKE (%, _, [a-z], [^a-z]) under a case-insensitive collation.
    static Regex Like(string p) => LikeCache.GetOrAdd(p, _ =>
    {
        var sb = new StringBuilder("^");
        for (int i = 0; i < p.Length; i++)
        {
            char c = p[i];
            int end = c == '[' ? p.IndexOf(']', i + 2) : -1;
            if (c == '%') sb.Append(".*");
            else if (c == '_') sb.Append('.');
            else if (end > 0)
            {
                string set = p.Substring(i + 1, end - i - 1);
                sb.Append('[');
                if (set.StartsWith('^')) { sb.Append('^'); set = set[1..]; }
                for (int j = 0; j < set.Length; j++)
                    sb.Append(set[j] == '-' && j > 0 && j < set.Length - 1 ? "-" : char.IsLetterOrDigit(set[j]) ? set[j].ToString() : "\\" + set[j]);
                sb.Append(']');
                i = end;
            }
            else sb.Append(Regex.Escape(c.ToString()));
        }
        return new Regex(sb.Append('$').ToString(), RegexOptions.IgnoreCase | RegexOptions.Singleline | RegexOptions.CultureInvariant);
    });

    DateTime? ParseDate(string s)
    {
        var m = DateRx.Match(s);
        if (!m.Success) return null;
        int G(int i) => m.Groups[i].Success ? int.Parse(m.Groups[i].Value, Inv) : 0;
        int a = G(1), b = G(2), c = G(3), y, mo, d;
        if (m.Groups[1].Length == 4) (y, mo, d) = (a, b, c);
        else if (m.Groups[3].Length == 4) (y, mo, d) = dateFormat.StartsWith('d') ? (c, b, a) : (c, a, b);
        else if (dateFormat == "ymd") (y, mo, d) = (a, b, c);
        else if (dateFormat == "ydm") (y, mo, d) = (a, c, b);
        else if (dateFormat == "dmy") (y, mo, d) = (c, b, a);
        else if (dateFormat == "myd") (y, mo, d) = (b, a, c);
        else if (dateFormat == "dym") (y, mo, d) = (b, c, a);
        else (y, mo, d) = (c, a, b);
        if (y < 100) y += y < 50 ? 2000 : 1900;
        int h = G(4);
        string ap = m.Groups[8].Value.ToUpperInvariant();
        if (ap == "PM" && h < 12) h += 12;
        if (ap == "AM" && h == 12) h = 0;
        double frac = m.Groups[7].Success ? double.Parse("0." + m.Groups[7].Value, Inv) : 0;
        try { return new DateTime(y, mo, d, h, G(5), G(6)).AddMilliseconds(Math.Round(frac * 1000)); }
        catch (ArgumentOutOfRangeException) { return null; }
    }

    static string Canon(DateTime d) => d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv);

    // ---------------------------------------------------------------- result sets

    static (string, TypeInfo)[] ReadSet(SqliteDataReader r, out List<object[]> rows)
    {
        rows = new List<object[]>();
        var decl = new string[r.FieldCount];
        for (int i = 0; i < decl.Length; i++) try { decl[i] = r.GetDataTypeName(i).Trim().ToLowerInvariant(); } catch (Exception) { decl[i] = ""; }
        while (r.Read())
        {
            var a = new object[r.FieldCount];
            r.GetValues(a);
            rows.Add(a);
        }
        var cols = new (string, TypeInfo)[r.FieldCount];
        for (int i = 0; i < cols.Length; i++)
        {
            var vals = rows.Select(x => x[i]).Where(x => x is not DBNull).ToList();
            bool shortText = vals.All(x => !(x is string s) || s.Length <= 4000);
            // Column types come from SQLite's declared type or else from the returned values, so
            // an undeclared column whose values are all NULL is sent as int. SQL Server sends the
            // expression's own type.
            cols[i] = (r.GetName(i), decl[i] switch
            {
                "bit" => TypeInfo.Bit,
                "datetime" or "smalldatetime" or "date" => TypeInfo.DateTime,
                "ntext" or "text" => TypeInfo.NText,
                "image" => TypeInfo.Image,
                "nvarchar" or "varchar" or "nchar" or "char" => shortText ? TypeInfo.NVarChar : TypeInfo.NText,
                _ => vals.FirstOrDefault() switch
                {
                    long => vals.All(x => x is long l && l >= int.MinValue && l <= int.MaxValue) ? TypeInfo.Int : TypeInfo.BigInt,
                    double => TypeInfo.Float,
                    string => shortText ? TypeInfo.NVarChar : TypeInfo.NText,
                    byte[] => TypeInfo.Image,
                    _ => TypeInfo.Int
                }
            });
        }
        return cols;
    }

    void WriteRows((string name, TypeInfo type)[] cols, List<object[]> rows)
    {
        o.B(0x81); o.U16(cols.Length);
        foreach (var (name, type) in cols)
        {
            o.I32(0); o.U16(1);
            WriteTypeInfo(type, true);
            o.BVarChar(name.Length > 128 ? name[..128] : name);
        }
        foreach (var row in rows)
        {
            o.B(0xD1);
            for (int i = 0; i < cols.Length; i++) WriteValue(cols[i].type, row[i]);
        }
        Done(StmtDone, 0x11, 0xC1, rows.Count);
    }

    void WriteTypeInfo(TypeInfo t, bool column)
    {
        o.B(t.Type);
        switch (t.Type)
        {
            case 0x26: case 0x68: case 0x6D: case 0x6F: case 0x6E: case 0x24: o.B(t.Len); break;
            case 0x6A: case 0x6C: o.B(t.Len); o.B(t.Prec); o.B(t.Scale); break;
            case 0x2A: case 0x29: case 0x2B: o.B(t.Scale); break;
            case 0xA7: case 0xAF: case 0xE7: case 0xEF: o.U16(t.Len); o.Bytes(t.Coll); break;
            case 0xA5: case 0xAD: o.U16(t.Len); break;
            case 0x23: case 0x63: o.I32(t.Len); o.Bytes(t.Coll); if (column) { o.B(1); o.USVarChar("T"); } break;
            case 0x22: o.I32(t.Len); if (column) { o.B(1); o.USVarChar("T"); } break;
        }
    }

    void WriteValue(TypeInfo t, object v)
    {
        bool nul = v == null || v is DBNull;
        switch (t.Type)
        {
            case 0x26:
                if (nul) { o.B(0); break; }
                long n = Convert.ToInt64(v, Inv);
                o.B(t.Len);
                if (t.Len == 1) o.B((int)n); else if (t.Len == 2) o.U16((int)n); else if (t.Len == 4) o.I32((int)n); else o.I64(n);
                break;
            case 0x68:
                if (nul) o.B(0); else { o.B(1); o.B(Convert.ToInt64(v, Inv) != 0 ? 1 : 0); }
                break;
            case 0x6D:
                if (nul) o.B(0);
                else if (t.Len == 4) { o.B(4); o.Bytes(BitConverter.GetBytes(Convert.ToSingle(v, Inv))); }
                else { o.B(8); o.Bytes(BitConverter.GetBytes(Convert.ToDouble(v, Inv))); }
                break;
            case 0x6F:
                if (nul || ParseDate(Convert.ToString(v, Inv)) is not DateTime d) { o.B(0); break; }
                var days = (d.Date - new DateTime(1900, 1, 1)).Days;
                if (t.Len == 4) { o.B(4); o.U16(days); o.U16((int)d.TimeOfDay.TotalMinutes); }
                else { o.B(8); o.I32(days); o.I32((int)Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)); }
                break;
            case 0xE7: case 0xEF: case 0xA7: case 0xAF: case 0xA5: case 0xAD:
                {
                    byte[] b = nul ? null : t.Type is 0xE7 or 0xEF ? Encoding.Unicode.GetBytes(Str(v))
                        : t.Type is 0xA7 or 0xAF ? Encoding.Latin1.GetBytes(Str(v)) : Bin(v);
                    if (b != null && t.Type == 0xAD && b.Length < t.Len && t.Len != 0xFFFF) Array.Resize(ref b, t.Len);
                    if (t.Len == 0xFFFF)
                    {
                        if (b == null) { o.I64(-1); break; }
                        o.I64(b.Length);
                        if (b.Length > 0) { o.I32(b.Length); o.Bytes(b); }
                        o.I32(0);
                    }
                    else if (b == null) o.U16(0xFFFF);
                    else { o.U16(b.Length); o.Bytes(b); }
                    break;
                }
            case 0x63: case 0x23: case 0x22:
                {
                    if (nul) { o.B(0); break; }
                    byte[] b = t.Type == 0x22 ? Bin(v) : t.Type == 0x63 ? Encoding.Unicode.GetBytes(Str(v)) : Encoding.Latin1.GetBytes(Str(v));
                    o.B(16); o.Bytes(new byte[16]); o.Bytes(new byte[8]); o.I32(b.Length); o.Bytes(b);
                    break;
                }
            default: o.B(0); break;
        }
    }

    static string Str(object v) => v is byte[] b ? Encoding.Unicode.GetString(b) : Convert.ToString(v, Inv);
    static byte[] Bin(object v) => v switch { byte[] b => b, string s => Encoding.Unicode.GetBytes(s), long l => BitConverter.GetBytes(l), _ => Array.Empty<byte>() };

    // ---------------------------------------------------------------- RPC parameters read

    static TypeInfo ReadTypeInfo(BinaryReader r)
    {
        var t = new TypeInfo { Type = r.ReadByte() };
        switch (t.Type)
        {
            case 0x26: case 0x68: case 0x6D: case 0x6F: case 0x6E: case 0x24: t.Len = r.ReadByte(); break;
            case 0x6A: case 0x6C: t.Len = r.ReadByte(); t.Prec = r.ReadByte(); t.Scale = r.ReadByte(); break;
            case 0x2A: case 0x29: case 0x2B: t.Scale = r.ReadByte(); break;
            case 0x28: break;
            case 0xA7: case 0xAF: case 0xE7: case 0xEF: t.Len = r.ReadUInt16(); t.Coll = r.ReadBytes(5); break;
            case 0xA5: case 0xAD: t.Len = r.ReadUInt16(); break;
            case 0x23: case 0x63: t.Len = r.ReadInt32(); t.Coll = r.ReadBytes(5); break;
            case 0x22: t.Len = r.ReadInt32(); break;
            default: throw new IOException($"parameter type 0x{t.Type:X2} not supported");
        }
        return t;
    }

    object ReadValue(BinaryReader r, TypeInfo t)
    {
        byte[] b;
        switch (t.Type)
        {
            case 0x23: case 0x63: case 0x22:
                int len = r.ReadInt32();
                if (len < 0) return DBNull.Value;
                b = r.ReadBytes(len);
                break;
            case 0xA7: case 0xAF: case 0xE7: case 0xEF: case 0xA5: case 0xAD:
                if (t.Len == 0xFFFF)
                {
                    if (r.ReadUInt64() == ulong.MaxValue) return DBNull.Value;
                    var ms = new MemoryStream();
                    for (uint c; (c = r.ReadUInt32()) != 0;) ms.Write(r.ReadBytes((int)c));
                    b = ms.ToArray();
                }
                else
                {
                    int n = r.ReadUInt16();
                    if (n == 0xFFFF) return DBNull.Value;
                    b = r.ReadBytes(n);
                }
                break;
            default:
                int k = r.ReadByte();
                if (k == 0) return DBNull.Value;
                b = r.ReadBytes(k);
                switch (t.Type)
                {
                    case 0x26: return k == 1 ? b[0] : k == 2 ? (long)BitConverter.ToInt16(b) : k == 4 ? (long)BitConverter.ToInt32(b) : BitConverter.ToInt64(b);
                    case 0x68: return (long)b[0];
                    case 0x6D: return k == 4 ? BitConverter.ToSingle(b) : BitConverter.ToDouble(b);
                    case 0x6F:
                        var d = k == 4 ? new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b)).AddMinutes(BitConverter.ToUInt16(b, 2))
                            : new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3));
                        return Canon(d);
                    case 0x6A: case 0x6C:
                        // Decimal and numeric parameters are returned as double, losing exact
                        // precision.
                        var m = new decimal(BitConverter.ToInt32(b, 1), k > 5 ? BitConverter.ToInt32(b, 5) : 0, k > 9 ? BitConverter.ToInt32(b, 9) : 0, b[0] == 0, t.Scale);
                        return (double)m;
                    // uniqueidentifier parameters are returned as strings, not as Guid values.
                    case 0x24: return new Guid(b).ToString();
                }
                return b;
        }
        return t.Type is 0xE7 or 0xEF or 0x63 ? Encoding.Unicode.GetString(b) : t.Type is 0xA7 or 0xAF or 0x23 ? Encoding.Latin1.GetString(b) : b;
    }
}
