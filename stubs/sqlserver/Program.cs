// SQL Server stand-in (DESIGN "Database"): SQL Server can't be had here, so this small TDS 7.4 listener
// answers Mono's System.Data.SqlClient on 127.0.0.1 and runs every batch, RPC call and bulk load on a SQLite
// file through Microsoft.Data.Sqlite. Stored procedures are the SQLite scripts db/procedures/<name>.sql, SQL functions
// the SELECTs db/functions/<name>.sql.
//   mono SqlServerStandIn.exe --db db [--database run/cu.sqlite] --init   make a fresh database file and exit
//   mono SqlServerStandIn.exe --db db [--database run/cu.sqlite] [--port 1433]   serve it on 127.0.0.1
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace SqlServerStandIn
{
    static class Program
    {
        static int Main(string[] a)
        {
            int port = 1433; string dir = "db", file = null; bool init = false;
            for (int i = 0; i < a.Length; i++)
                switch (a[i])
                {
                    case "--port": port = int.Parse(a[++i]); break;
                    case "--db": dir = a[++i]; break;
                    case "--database": file = a[++i]; break;
                    case "--init": init = true; break;
                    default: Console.Error.WriteLine("unknown argument " + a[i]); return 2;
                }
            file = Path.GetFullPath(file ?? Path.Combine(dir, "..", "run", "cu.sqlite"));
            dir = Path.GetFullPath(dir);
            if (init) return Init(dir, file);
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" + port + ", database " + file);
            while (true)
            {
                var client = listener.AcceptTcpClient();
                new Thread(() =>
                {
                    try { new Session(client, new Engine(file, Path.Combine(dir, "procedures"))).Run(); }
                    catch (Exception ex) { Console.Error.WriteLine(ex); client.Close(); }
                }) { IsBackground = true }.Start();
            }
        }

        // A fresh database: db/tables/*.sql in name order, then db/seed.sql (SQLite scripts, with the same translations).
        static int Init(string dir, string file)
        {
            foreach (var f in new[] { file, file + "-wal", file + "-shm", file + "-journal" }) File.Delete(f);
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            var e = new Engine(file, Path.Combine(dir, "procedures"));
            e.Script("PRAGMA journal_mode=WAL;");
            var scripts = Directory.GetFiles(Path.Combine(dir, "tables"), "*.sql").OrderBy(f => f, StringComparer.Ordinal).ToList();
            if (File.Exists(Path.Combine(dir, "seed.sql"))) scripts.Add(Path.Combine(dir, "seed.sql"));
            foreach (var s in scripts)
            {
                try { e.Script(File.ReadAllText(s)); }
                catch (Exception ex) { Console.Error.WriteLine(s + ": " + ex.Message); return 1; }
            }
            e.Db.Close();
            Console.WriteLine("made " + file + " from " + scripts.Count + " scripts");
            return 0;
        }
    }
}
