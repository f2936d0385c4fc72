#!/bin/sh
# Settings step for runs against the stand-in cloud server (stubs/CloudServer); not part of the client.
# Writes the client's own settings for the current user into Mono's registry (~/.mono/registry/CurrentUser):
# servicePortalURL and serviceGatewayURL under HKCU\SOFTWARE\OBSAZA\OmniStore\YoStore (client, panel and
# sync engine), and adds the server's self-made certificate to this user's Mono trust store. It also sets
# the client's manual proxy (UseProxy "Y", ProxyUrl 127.0.0.1, ProxyPort <port> under the OBSAZA key,
# where PF keeps it and the engine reads it): the server tunnels a CONNECT to
# itself, so the update feeds and downloads the client names by fixed host (/gus/AWS/...) reach it, while
# Mono sends loopback calls past the proxy. keycloakURL (same key) is the server's Keycloak stand-in, which
# the Google / Facebook sign-in uses. The Mono-run programs then reach https://127.0.0.1:<port>; no
# URL in the code is changed.
# Usage: stubs/point-client-at-cloudserver.sh <port> <data folder the server was started with>
set -e
port="$1"
data="$2"
if [ -z "$port" ] || [ ! -f "$data/server.pem" ]; then
    echo "usage: $0 <port> <server data folder>   (start the server first: it writes server.pem there)" >&2
    exit 2
fi
url="https://127.0.0.1:$port"
script=$(mktemp --suffix=.cs)
trap 'rm -f "$script"' EXIT
cat > "$script" <<CS
using (var key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"SOFTWARE\OBSAZA\OmniStore\YoStore"))
{
    key.SetValue("servicePortalURL", "$url");
    key.SetValue("serviceGatewayURL", "$url");
    key.SetValue("UseProxy", "Y");
    key.SetValue("ProxyUrl", "127.0.0.1");
    key.SetValue("ProxyPort", "$port");
    key.SetValue("keycloakURL", "$url");
}
CS
csharp "$script"
cert-sync --user "$data/server.pem" > /dev/null
echo "client settings point at $url"
