// Stand-in for the remoting host that served RDAccess (normally a web site on the database server): it publishes
// RemotDatabaseAccess.RDAccess over an HTTP channel at http://<address>:<port>/RemotDatabaseAccess/RDAccess.soap,
// the address 036's RemotingClientRoutines builds from g_HttpUrl. Each call runs against the database that the
// client's connection string names (the SQL Server stand-in). Start: mono RemotDatabaseAccess.exe --port <port>
using System;
using System.Collections;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Http;
using System.Threading;

namespace RemotDatabaseAccess
{
    public static class Host
    {
        public static void Main(string[] args)
        {
            int port = 8000;
            for (int i = 0; i + 1 < args.Length; i++)
                if (args[i] == "--port") port = int.Parse(args[i + 1]);
            var props = new Hashtable { ["port"] = port, ["bindTo"] = "127.0.0.1" };
            ChannelServices.RegisterChannel(new HttpChannel(props, null, null), false);
            RemotingConfiguration.RegisterWellKnownServiceType(typeof(RDAccess), "RemotDatabaseAccess/RDAccess.soap", WellKnownObjectMode.SingleCall);
            Console.WriteLine("listening on http://127.0.0.1:" + port + "/RemotDatabaseAccess/RDAccess.soap");
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
