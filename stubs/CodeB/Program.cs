// Stand-in for the CodeB remote signing service and for the time-stamp authority (RFC 3161)
// that it and local signing use. Both listen on 127.0.0.1 only.
//   CodeB.exe tsa   <port>                  the time-stamp authority
//   CodeB.exe serve <port> <user> <password> [tsa-url]   the remote signing service
using System;
using System.Threading;
using Org.BouncyCastle.Asn1.X509;
using Org.BouncyCastle.Crypto;
using Org.BouncyCastle.Crypto.Generators;
using Org.BouncyCastle.Crypto.Operators;
using Org.BouncyCastle.Math;
using Org.BouncyCastle.Security;
using Org.BouncyCastle.X509;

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

    /// <summary>A self-signed RSA test certificate made at start, with its key; the usage, when given, is marked critical.</summary>
    internal static X509Certificate TestCertificate(string name, out AsymmetricKeyParameter key, ExtendedKeyUsage usage = null)
    {
        var keys = new RsaKeyPairGenerator();
        keys.Init(new KeyGenerationParameters(new SecureRandom(), 2048));
        AsymmetricCipherKeyPair pair = keys.GenerateKeyPair();
        var gen = new X509V3CertificateGenerator();
        gen.SetSerialNumber(BigInteger.ValueOf(DateTime.UtcNow.Ticks));
        gen.SetIssuerDN(new X509Name("CN=" + name));
        gen.SetSubjectDN(new X509Name("CN=" + name));
        gen.SetNotBefore(DateTime.UtcNow.AddDays(-1));
        gen.SetNotAfter(DateTime.UtcNow.AddYears(1));
        gen.SetPublicKey(pair.Public);
        if (usage != null) gen.AddExtension(X509Extensions.ExtendedKeyUsage, true, usage);
        key = pair.Private;
        return gen.Generate(new Asn1SignatureFactory("SHA256WithRSA", key));
    }
}
