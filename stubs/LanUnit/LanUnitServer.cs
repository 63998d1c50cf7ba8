// Stand-in for the LAN I/O unit, a device that can't be had here: it listens on 127.0.0.1 and
// answers pcode, info, read and write the way the programs expect, every reply ended by "\r\n>".
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace LanUnit
{
    public class LanUnitServer
    {
        readonly TcpListener _listener;
        readonly string _productCode;
        string _value = "0x00";

        public LanUnitServer(int port, string productCode)
        {
            _listener = new TcpListener(IPAddress.Loopback, port);
            _productCode = productCode;
        }

        public int Port
        {
            get { return ((IPEndPoint)_listener.LocalEndpoint).Port; }
        }

        public void Start()
        {
            _listener.Start();
            new Thread(AcceptLoop) { IsBackground = true }.Start();
        }

        public void Stop()
        {
            _listener.Stop();
        }

        void AcceptLoop()
        {
            try
            {
                while (true)
                {
                    TcpClient client = _listener.AcceptTcpClient();
                    new Thread(() => Serve(client)) { IsBackground = true }.Start();
                }
            }
            catch (SocketException)
            {
                // Stop() ends the accept loop.
            }
        }

        void Serve(TcpClient client)
        {
            using (client)
            using (NetworkStream stream = client.GetStream())
            {
                try
                {
                    Write(stream, ">");
                    var line = new StringBuilder();
                    int b;
                    while ((b = stream.ReadByte()) != -1)
                    {
                        if (b != '\n')
                        {
                            line.Append((char)b);
                            continue;
                        }
                        Write(stream, Answer(line.ToString().TrimEnd('\r')) + "\r\n>");
                        line.Clear();
                    }
                }
                catch (System.IO.IOException)
                {
                    // The client went away.
                }
            }
        }

        string Answer(string command)
        {
            lock (this)
            {
                if (command == "pcode") return _productCode;
                if (command == "read") return _value;
                if (command == "info") return "INFO pcode " + _productCode + " value " + _value;
                if (command.StartsWith("write "))
                {
                    _value = command.Substring("write ".Length).Trim();
                    return "OK";
                }
                return "ERROR " + command;
            }
        }

        static void Write(NetworkStream stream, string text)
        {
            byte[] bytes = Encoding.ASCII.GetBytes(text);
            stream.Write(bytes, 0, bytes.Length);
        }
    }
}
