// Stand-in: replaces SQL Server with PostgreSQL for this project's tests and tries.
// Listens on 127.0.0.1 (port: --port N, env SQLSTUB_PORT, default 1433) and speaks TDS to System.Data.SqlClient.
using System.Net;
using System.Net.Sockets;
using SqlServerStub.Tds;

namespace SqlServerStub
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            System.Text.Encoding.RegisterProvider(System.Text.CodePagesEncodingProvider.Instance);
            int port = 1433;
            string env = Environment.GetEnvironmentVariable("SQLSTUB_PORT");
            if (!string.IsNullOrEmpty(env)) port = int.Parse(env);
            for (int i = 0; i + 1 < args.Length; i++)
                if (args[i] == "--port") port = int.Parse(args[i + 1]);

            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine($"SqlServerStub: nasłuchuje na 127.0.0.1:{port}");
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                var thread = new Thread(() => new TdsConnection(client).Run()) { IsBackground = true };
                thread.Start();
            }
        }
    }
}
