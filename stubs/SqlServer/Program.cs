// Stand-in for SQL Server: entry point. Usage:
//   dotnet run --project stubs/SqlServer -- --data <file.db> --port <port> [--init <dir of .sql scripts>] [--verbose]
// Listens on 127.0.0.1 only; scripts of --init run once, in name order, split at GO lines, when the data file is new.
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServerStandIn;

public static class Program
{
    public static bool Verbose;

    public static int Main(string[] args)
    {
        string data = null, init = null; int port = 0;
        for (int i = 0; i < args.Length; i++)
            switch (args[i])
            {
                case "--data": data = args[++i]; break;
                case "--port": port = int.Parse(args[++i]); break;
                case "--init": init = args[++i]; break;
                case "--verbose": Verbose = true; break;
            }
        if (data == null || port <= 0) { Console.Error.WriteLine("usage: --data <file.db> --port <port> [--init <dir>] [--verbose]"); return 2; }
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
        SQLitePCL.Batteries_V2.Init();
        bool isNew = !File.Exists(data) || new FileInfo(data).Length == 0;
        Session.DataPath = Path.GetFullPath(data);
        using (var s = new Session { Out = new NullSink { Log = true } })
            if (isNew && init != null) RunScripts(s, init);
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Console.WriteLine($"listening on 127.0.0.1:{port}");
        Console.Out.Flush();
        while (true)
        {
            var c = listener.AcceptTcpClient();
            c.NoDelay = true;
            new Thread(new TdsConnection(c).Run) { IsBackground = true }.Start();
        }
    }

    /// <summary>Runs the .sql files of a folder in name order, each split into batches at GO lines.</summary>
    static void RunScripts(Session s, string dir)
    {
        foreach (var file in Directory.GetFiles(dir, "*.sql").OrderBy(f => Path.GetFileName(f), StringComparer.Ordinal))
        {
            var text = File.ReadAllText(file);
            int n = 0, failed = 0;
            foreach (var batch in Regex.Split(text, @"^\s*go\s*(?:--.*)?$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
            {
                if (batch.Trim() == "") continue;
                n++;
                if (!s.RunBatch(batch)) { failed++; Console.Error.WriteLine($"{Path.GetFileName(file)}: batch {n} failed: {batch.Trim().Split('\n')[0]}"); }
            }
            Console.WriteLine($"{Path.GetFileName(file)}: {n} batches, {failed} failed");
        }
    }
}
