// Part of the stand-in cloud server (stubs/CloudServer): the self-made HTTPS certificate for 127.0.0.1, and
// the ones it signs for other host names reached through its proxy tunnel.
using System.Net;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;

namespace CloudServer
{
    static class Certificates
    {
        /// <summary>Loads the certificate kept in the data folder, or makes a self-signed one for
        /// 127.0.0.1 and localhost and keeps it there, with its public part in server.pem for trust stores.</summary>
        public static X509Certificate2 LoadOrCreate(string pfxPath)
        {
            string pemPath = Path.ChangeExtension(pfxPath, ".pem");
            if (File.Exists(pfxPath))
            {
                var kept = X509CertificateLoader.LoadPkcs12FromFile(pfxPath, "");
                if (!File.Exists(pemPath)) File.WriteAllText(pemPath, kept.ExportCertificatePem() + "\n");
                return kept;
            }
            using var rsa = RSA.Create(2048);
            var req = new CertificateRequest("CN=127.0.0.1", rsa, HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1);
            var san = new SubjectAlternativeNameBuilder();
            san.AddIpAddress(IPAddress.Loopback);
            san.AddDnsName("localhost");
            // Mono checks the host against DNS names only, so the address is named that way too.
            san.AddDnsName("127.0.0.1");
            req.CertificateExtensions.Add(san.Build());
            req.CertificateExtensions.Add(new X509BasicConstraintsExtension(true, false, 0, true));
            req.CertificateExtensions.Add(new X509KeyUsageExtension(X509KeyUsageFlags.DigitalSignature | X509KeyUsageFlags.KeyEncipherment | X509KeyUsageFlags.KeyCertSign, true));
            req.CertificateExtensions.Add(new X509EnhancedKeyUsageExtension(new OidCollection { new Oid("1.3.6.1.5.5.7.3.1") }, false));
            using var made = req.CreateSelfSigned(DateTimeOffset.UtcNow.AddDays(-1), DateTimeOffset.UtcNow.AddYears(5));
            File.WriteAllBytes(pfxPath, made.Export(X509ContentType.Pfx, ""));
            File.WriteAllText(pemPath, made.ExportCertificatePem() + "\n");
            return X509CertificateLoader.LoadPkcs12FromFile(pfxPath, "");
        }

        static readonly Dictionary<string, X509Certificate2> hosts = new Dictionary<string, X509Certificate2>();

        /// <summary>The certificate for the host a TLS client names: the server's own for none, an address or
        /// localhost, else one for that host name signed by the server's own (which the trust store holds).</summary>
        public static X509Certificate2 For(X509Certificate2 root, string host)
        {
            if (string.IsNullOrEmpty(host) || host == "localhost" || IPAddress.TryParse(host, out _)) return root;
            lock (hosts)
            {
                if (hosts.TryGetValue(host, out var made)) return made;
                using var rsa = RSA.Create(2048);
                var req = new CertificateRequest("CN=" + host, rsa, HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1);
                var san = new SubjectAlternativeNameBuilder();
                san.AddDnsName(host);
                req.CertificateExtensions.Add(san.Build());
                req.CertificateExtensions.Add(new X509EnhancedKeyUsageExtension(new OidCollection { new Oid("1.3.6.1.5.5.7.3.1") }, false));
                var notAfter = root.NotAfter.ToUniversalTime() < DateTime.UtcNow.AddYears(1) ? root.NotAfter.ToUniversalTime() : DateTime.UtcNow.AddYears(1);
                using var signed = req.Create(root, DateTimeOffset.UtcNow.AddDays(-1), notAfter, RandomNumberGenerator.GetBytes(8));
                using var withKey = signed.CopyWithPrivateKey(rsa);
                return hosts[host] = X509CertificateLoader.LoadPkcs12(withKey.Export(X509ContentType.Pfx, ""), "");
            }
        }
    }
}
