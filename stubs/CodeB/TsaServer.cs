// Stand-in for a time-stamp authority (RFC 3161) on 127.0.0.1.
using System;

namespace CodeB
{
    public static class TsaServer
    {
        public static void Start(int port)
        {
            throw new NotImplementedException();
        }
    }
}
