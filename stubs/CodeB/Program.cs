// Stand-in for the CodeB remote signing service and for the time-stamp authority (RFC 3161)
// that it and local signing use. Both listen on 127.0.0.1 only.
//   CodeB.exe tsa   <port>                  the time-stamp authority
//   CodeB.exe serve <port> <user> <password> [tsa-url]   the remote signing service
using System;
using System.Threading;

namespace CodeB;

public static class Program
{
    public static int Main(string[] args)
    {
        if (args.Length >= 2 && args[0] == "tsa")
            TsaServer.Start(int.Parse(args[1]));
        else if (args.Length >= 4 && args[0] == "serve")
            SignServer.Start(int.Parse(args[1]), args[2], args[3], args.Length > 4 ? args[4] : "");
        else
        {
            Console.Error.WriteLine("usage: CodeB tsa <port> | CodeB serve <port> <user> <password> [tsa-url]");
            return 2;
        }
        Thread.Sleep(Timeout.Infinite);
        return 0;
    }
}
