// Part of the stand-in cloud server (stubs/CloudServer): the HTTP proxy's CONNECT step. A client whose
// proxy setting names this server asks it to CONNECT to a host; the server answers 200 and serves the
// tunnelled connection itself (TLS or plain), whatever the host.
using System.Buffers;
using System.IO.Pipelines;
using System.Text;
using Microsoft.AspNetCore.Connections;

namespace CloudServer
{
    static class Proxy
    {
        static readonly byte[] Connect = Encoding.ASCII.GetBytes("CONNECT ");
        static readonly byte[] HeadEnd = Encoding.ASCII.GetBytes("\r\n\r\n");

        /// <summary>Reads the first bytes of a connection; while they are a CONNECT request, answers it and
        /// drops it from the input. Returns the read that starts the connection proper (not yet consumed),
        /// or null when the client went away.</summary>
        public static async Task<ReadResult?> SkipConnectAsync(ConnectionContext c)
        {
            PipeReader input = c.Transport.Input;
            while (true)
            {
                var read = await input.ReadAsync();
                var buf = read.Buffer;
                if (buf.Length < Connect.Length && !read.IsCompleted && StartsLike(buf, Connect))
                {
                    input.AdvanceTo(buf.Start, buf.End);
                    continue;
                }
                if (!StartsLike(buf, Connect) || buf.Length < Connect.Length) return read;
                byte[] seen = buf.ToArray();
                int end = IndexOf(seen, HeadEnd);
                if (end < 0)
                {
                    if (read.IsCompleted) return null;
                    input.AdvanceTo(buf.Start, buf.End);
                    continue;
                }
                input.AdvanceTo(buf.GetPosition(end + HeadEnd.Length));
                await c.Transport.Output.WriteAsync(Encoding.ASCII.GetBytes("HTTP/1.1 200 Connection established\r\n\r\n"));
            }
        }

        static bool StartsLike(ReadOnlySequence<byte> buf, byte[] prefix)
        {
            var head = buf.Slice(0, Math.Min(buf.Length, prefix.Length)).ToArray();
            for (int i = 0; i < head.Length; i++) if (head[i] != prefix[i]) return false;
            return head.Length > 0;
        }

        static int IndexOf(byte[] data, byte[] part)
        {
            for (int i = 0; i + part.Length <= data.Length; i++)
                if (data.AsSpan(i, part.Length).SequenceEqual(part)) return i;
            return -1;
        }
    }
}
