// Stand-in for Microsoft SQL Server on this machine, not the product's code.
// A small TDS server on 127.0.0.1 that hands every statement to the local PostgreSQL cluster, so that the
// program's System.Data.SqlClient can reach "the GT database". Settings: settings.conf beside this file
// (or the path given as the first argument). Started by start.sh.
using System.Net;
using System.Net.Sockets;
using Npgsql;

sealed class Settings
{
    public int Port = 1433;
    public Dictionary<string, string> Logins = new(StringComparer.OrdinalIgnoreCase);
    public string Database = "GT_DEMO";
    public NpgsqlConnectionStringBuilder Pg = new()
    {
        Host = "127.0.0.1", Port = 5432, Username = "gt_tds", Password = "gt_tds",
        SearchPath = "dbo, pg_catalog, public", IncludeErrorDetail = true, CommandTimeout = 0,
    };
    public Dictionary<string, string> Schema = new();
    public bool LogStatements;

    public static Settings Load(string path)
    {
        var s = new Settings();
        string dir = Path.GetDirectoryName(Path.GetFullPath(path));
        string schema = "gt_demo.sql";
        foreach (var raw in File.ReadAllLines(path))
        {
            string line = raw.Trim();
            int eq = line.IndexOf('=');
            if (line.Length == 0 || line[0] == '#' || eq < 0) continue;
            string k = line[..eq].Trim(), v = line[(eq + 1)..].Trim();
            switch (k)
            {
                case "port": s.Port = int.Parse(v); break;
                case "database": s.Database = v; break;
                case "schema": schema = v; break;
                case "pg.host": s.Pg.Host = v; break;
                case "pg.port": s.Pg.Port = int.Parse(v); break;
                case "pg.user": s.Pg.Username = v; break;
                case "pg.password": s.Pg.Password = v; break;
                case "pg.searchpath": s.Pg.SearchPath = v; break;
                case "log.statements": s.LogStatements = v is "yes" or "true" or "1"; break;
                // Logins are kept as plain user and password pairs from the settings file, with no
                // server roles, permissions or Windows accounts; the user names match without
                // regard to case.
                default: if (k.StartsWith("login.")) s.Logins[k[6..]] = v; break;
            }
        }
        string file = Path.Combine(dir, schema);
        if (File.Exists(file)) TSql.AddSpellings(File.ReadAllText(file), s.Schema);
        else Log($"schema file {file} not found: column names keep the statement's or PostgreSQL's spelling");
        return s;
    }

    // TDS database name -> PostgreSQL database (lower case: GT_DEMO -> gt_demo).
    public string PgConnection(string database) =>
        new NpgsqlConnectionStringBuilder(Pg.ConnectionString) { Database = database.ToLowerInvariant() }.ConnectionString;

    public static void Log(string text) => Console.WriteLine($"{DateTime.Now:yyyy-MM-dd HH:mm:ss} {text}");
}

static class Program
{
    static int Main(string[] args)
    {
        string path = args.Length > 0 ? args[0] : Path.Combine(AppContext.BaseDirectory, "settings.conf");
        if (!File.Exists(path)) path = Path.Combine(Directory.GetCurrentDirectory(), "settings.conf");
        var cfg = Settings.Load(path);
        // Only the loopback addresses are bound, so unlike SQL Server, which can be set to accept
        // clients from the network, this stub is reachable from this machine alone.
        var listeners = new List<TcpListener> { new(IPAddress.Loopback, cfg.Port) };
        if (Socket.OSSupportsIPv6) listeners.Add(new TcpListener(IPAddress.IPv6Loopback, cfg.Port));
        foreach (var l in listeners.ToList())
        {
            try { l.Start(); }
            catch (SocketException e) when (l.LocalEndpoint.AddressFamily == AddressFamily.InterNetworkV6) { listeners.Remove(l); Settings.Log("[::1] not used: " + e.Message); }
        }
        Settings.Log($"TDS stand-in for SQL Server listening on 127.0.0.1:{cfg.Port}, PostgreSQL {cfg.Pg.Host}:{cfg.Pg.Port} as {cfg.Pg.Username}");
        var tasks = listeners.Select(l => Task.Run(() =>
        {
            while (true)
            {
                var client = l.AcceptTcpClient();
                client.NoDelay = true;
                new Thread(() => new Session(client, cfg).Run()) { IsBackground = true }.Start();
            }
        })).ToArray();
        Task.WaitAny(tasks);
        Settings.Log("listener stopped: " + tasks.First(t => t.IsCompleted).Exception?.GetBaseException().Message);
        return 1;
    }
}
