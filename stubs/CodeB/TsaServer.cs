// Stand-in for a time-stamp authority (RFC 3161) on 127.0.0.1: a background thread answers
// requests to http://127.0.0.1:<port>/ with tokens signed by a test certificate made at start.
using System;
using System.Net;
using System.Threading;
using Org.BouncyCastle.Asn1.X509;
using Org.BouncyCastle.Crypto;
using Org.BouncyCastle.Math;
using Org.BouncyCastle.Tsp;
using Org.BouncyCastle.Utilities.Collections;
using Org.BouncyCastle.X509;

namespace CodeB;

public static class TsaServer
{
    public static void Start(int port)
    {
        // Every start makes a new self-signed certificate for signing tokens, whereas a public
        // time-stamp authority signs with a CA-issued certificate, so tokens from this stub chain
        // to no trusted root.
        X509Certificate cert = Program.TestCertificate("CodeB Test TSA", out AsymmetricKeyParameter key, new ExtendedKeyUsage(KeyPurposeID.id_kp_timeStamping));
        var tokens = new TimeStampTokenGenerator(key, cert, TspAlgorithms.Sha256, "1.3.6.1.4.1.99999.1");
        tokens.SetCertificates(CollectionUtilities.CreateStore(new[] { cert }));
        var responses = new TimeStampResponseGenerator(tokens, TspAlgorithms.Allowed);
        var listener = new HttpListener();
        listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
        listener.Start();
        long serial = 0;
        new Thread(() =>
        {
            while (true)
            {
                HttpListenerContext ctx = listener.GetContext();
                try
                {
                    byte[] reply = responses.Generate(new TimeStampRequest(ctx.Request.InputStream), BigInteger.ValueOf(++serial), DateTime.UtcNow).GetEncoded();
                    ctx.Response.ContentType = "application/timestamp-reply";
                    ctx.Response.OutputStream.Write(reply, 0, reply.Length);
                }
                catch (Exception)
                {
                    ctx.Response.StatusCode = 400;
                }
                ctx.Response.Close();
            }
        }) { IsBackground = true }.Start();
        Console.WriteLine("TSA on http://127.0.0.1:" + port + "/");
    }
}
