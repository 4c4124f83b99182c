// Stand-in for the CodeB remote signing service on 127.0.0.1.
using System;

namespace CodeB
{
    public static class SignServer
    {
        public static void Start(int port, string tsaUrl)
        {
            throw new NotImplementedException();
        }
    }
}
