// Stands in for the product's web server (evriza.example, and www.google.com for the connection check), reached as an HTTP proxy:
// `EvrizaServer.exe <folder> <port>` serves http://<host>/<path> from <folder>/<host>/<path> (index.html for "/"), lists the files
// of <folder>/<host>/files with their timestamps for 3getFiles.php, never grants a licence key, and records every request in
// <folder>/requests.log. Started in any other way, as the installer it hands out is, it records its arguments in <itself>.log.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace EvrizaServer
{
    static class Program
    {
        static void Main(string[] args)
        {
            if (args.Length != 2 || !Directory.Exists(args[0]))
            {
                File.AppendAllText(typeof(Program).Assembly.Location + ".log", "started " + string.Join(" ", args) + Environment.NewLine);
                return;
            }
            var listener = new TcpListener(IPAddress.Loopback, int.Parse(args[1]));
            listener.Start();
            while (true)
            {
                using (var client = listener.AcceptTcpClient())
                {
                    // a client that hangs up early costs only its own request
                    try { Serve(args[0], client.GetStream()); } catch (IOException) { }
                }
            }
        }

        static void Serve(string root, NetworkStream stream)
        {
            var reader = new StreamReader(stream, Encoding.ASCII);
            string request = reader.ReadLine() ?? "";
            while (!string.IsNullOrEmpty(reader.ReadLine())) { }
            File.AppendAllText(Path.Combine(root, "requests.log"), request + Environment.NewLine);
            var uri = new Uri(new Uri("http://localhost/"), request.Split(' ').ElementAtOrDefault(1) ?? "");
            string site = Path.Combine(root, uri.Host), page = uri.AbsolutePath.Trim('/'), file = Path.Combine(site, page == "" ? "index.html" : page);
            byte[] body = null;
            if (page == "3getFiles.php" && Directory.Exists(Path.Combine(site, "files")))
            {
                body = Encoding.UTF8.GetBytes(string.Concat(Directory.GetFiles(Path.Combine(site, "files")).OrderBy(f => f).Select(f =>
                    "<item><filename>files/" + Path.GetFileName(f) + "</filename><lasttime>" + File.GetLastWriteTime(f).ToString("yyyy-MM-dd HH:mm:ss") + "</lasttime></item>\n")));
            }
            else if (File.Exists(file))
            {
                body = File.ReadAllBytes(file);
                // the licence check: a reply that is 29 characters long as PelroRen reads it (past a byte-order mark, untrimmed),
                // or once trimmed, would be a licence key, and this stand-in grants none
                if (page == "3versionchk.php" && new StreamReader(new MemoryStream(body)).ReadToEnd() is string reply && (reply.Length == 29 || reply.Trim().Length == 29)) { body = Encoding.UTF8.GetBytes("Invalid"); }
            }
            byte[] head = Encoding.ASCII.GetBytes((body == null ? "HTTP/1.0 404 Not Found" : "HTTP/1.0 200 OK") + "\r\nContent-Length: " + (body ?? new byte[0]).Length + "\r\nConnection: close\r\n\r\n");
            stream.Write(head, 0, head.Length);
            if (body != null) { stream.Write(body, 0, body.Length); }
        }
    }
}
