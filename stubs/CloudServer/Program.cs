// Stand-in for the cloud storage service that the client, its sync engine and its panel talk to: the
// service portal, the service gateway, inforelay, webrelay and the chameleon message store, with plain
// stand-ins for the sign-in providers (SAML, OpenID/Keycloak with Google/Facebook hints, the MFA ticket
// mail) and the update feeds. It is not part of the client. It listens on 127.0.0.1 only, over HTTPS with
// a certificate it makes itself (and plain HTTP on the same port for the calls the client sends so; as an
// HTTP proxy it tunnels CONNECT to itself), and
// keeps accounts, tokens, folders and file contents in the data folder.
// Start: dotnet stubs/CloudServer/bin/Debug/CloudServer.dll <port> <datafolder>
using System.Net;
using Microsoft.AspNetCore.Connections;
using Microsoft.AspNetCore.Server.Kestrel.Core;
using Microsoft.AspNetCore.Server.Kestrel.Https;
using CloudServer;

if (args.Length < 2 || !int.TryParse(args[0], out int port))
{
    Console.Error.WriteLine("usage: CloudServer <port> <datafolder>");
    return 2;
}
string dataDir = Path.GetFullPath(args[1]);
Directory.CreateDirectory(dataDir);
var store = Store.Load(dataDir);
var cert = Certificates.LoadOrCreate(Path.Combine(dataDir, "server.pfx"));

var builder = WebApplication.CreateSlimBuilder();
builder.Logging.ClearProviders();
builder.Logging.AddSimpleConsole();
builder.Logging.SetMinimumLevel(LogLevel.Warning);
builder.WebHost.ConfigureKestrel(k =>
{
    k.Limits.MaxRequestBodySize = null;
    k.Listen(IPAddress.Loopback, port, l =>
    {
        // The portal calls the client makes without HTTPS come as plain HTTP to the same host and port:
        // a connection whose first byte is no TLS handshake (0x16) skips the TLS step.
        ConnectionDelegate plain = null;
        l.Protocols = HttpProtocols.Http1;
        // As the HTTP proxy in the client's settings it tunnels a CONNECT to any host to itself, so the
        // update feeds the client names by fixed host reach this server; TLS then shows a certificate for
        // the host the client asks for.
        l.Use(tls => async c =>
        {
            var read = await Proxy.SkipConnectAsync(c);
            if (read == null) return;
            bool isTls = read.Value.Buffer.Length > 0 && read.Value.Buffer.FirstSpan[0] == 0x16;
            c.Transport.Input.AdvanceTo(read.Value.Buffer.Start);
            await (isTls ? tls(c) : plain(c));
        });
        l.UseHttps(new HttpsConnectionAdapterOptions { ServerCertificateSelector = (_, host) => Certificates.For(cert, host) });
        l.Use(http => plain = http);
    });
});
var app = builder.Build();
var routes = new Routes(store);
app.Run(http => routes.Handle(http));
Console.WriteLine("CloudServer listening on https://127.0.0.1:" + port + "/ with data in " + dataDir);
app.Run();
return 0;
