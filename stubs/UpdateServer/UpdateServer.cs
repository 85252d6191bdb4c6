// Stand-in of the online update server that clsCCVTools downloads from (http://www.ccv-data.example/
// dvdprofiler/Data/ and .../CastCrew/): a small HTTP server on 127.0.0.1 that serves the files of a
// folder by their path. The program keeps its address and reaches this server as its proxy
// (http_proxy=http://127.0.0.1:PORT), so the requests name the whole address; only the path counts.
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace UpdateServer
{
    public sealed class UpdateServer : IDisposable
    {
        private readonly string mRoot;
        private readonly TcpListener mListener;

        public UpdateServer(string root, int port)
        {
            mRoot = Path.GetFullPath(root);
            mListener = new TcpListener(IPAddress.Loopback, port);
            mListener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public int Port => ((IPEndPoint)mListener.LocalEndpoint).Port;

        private void Serve()
        {
            try
            {
                while (true)
                {
                    using (TcpClient client = mListener.AcceptTcpClient())
                        Answer(client.GetStream());
                }
            }
            catch (SocketException)
            {
                // The listener was stopped.
            }
        }

        private void Answer(NetworkStream stream)
        {
            var reader = new StreamReader(stream, Encoding.ASCII);
            string[] request = (reader.ReadLine() ?? "").Split(' ');
            while (!string.IsNullOrEmpty(reader.ReadLine())) { }

            string target = request.Length > 1 ? request[1] : "/";
            string path = Uri.TryCreate(target, UriKind.Absolute, out Uri uri) ? uri.AbsolutePath : target;
            string file = Path.GetFullPath(Path.Combine(mRoot, Uri.UnescapeDataString(path).TrimStart('/')));
            bool found = file.StartsWith(mRoot) && File.Exists(file);
            byte[] body = found ? File.ReadAllBytes(file) : Encoding.ASCII.GetBytes("Not found: " + path);
            byte[] head = Encoding.ASCII.GetBytes((found ? "HTTP/1.1 200 OK" : "HTTP/1.1 404 Not Found") +
                "\r\nContent-Type: application/octet-stream\r\nContent-Length: " + body.Length + "\r\nConnection: close\r\n\r\n");
            stream.Write(head, 0, head.Length);
            stream.Write(body, 0, body.Length);
        }

        public void Dispose() => mListener.Stop();

        /// <summary>UpdateServer.exe [folder] [port]: serves the folder (default: Data beside the program).</summary>
        public static void Main(string[] args)
        {
            string folder = args.Length > 0 ? args[0] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data");
            int port = args.Length > 1 ? int.Parse(args[1]) : 8631;
            using (var server = new UpdateServer(folder, port))
            {
                Console.WriteLine("Serving " + folder + " as the update server; start the host with http_proxy=http://127.0.0.1:" + server.Port);
                Thread.Sleep(Timeout.Infinite);
            }
        }
    }
}
