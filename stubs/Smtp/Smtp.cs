// Stand-in for the SMTP server that SelriVo Server mails alarms through; not part of the product.
// It takes plain SMTP (HELO/EHLO, MAIL, RCPT, DATA, RSET, NOOP, QUIT) on loopback and keeps each
// message it receives: in Messages, and as a .eml file when a folder is given.
//   mono Smtp.exe [--port 2525] [--dir FOLDER]
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace Stubs.Smtp
{
    public class SmtpServer
    {
        public class Mail { public string From; public List<string> To = new List<string>(); public string Data; }

        public readonly List<Mail> Messages = new List<Mail>();
        readonly TcpListener m_listener;
        readonly string m_dir;

        public SmtpServer(int port, string dir = null)
        {
            m_dir = dir;
            m_listener = new TcpListener(IPAddress.Loopback, port);
            m_listener.Start();
            new Thread(() => { while (true) { try { TcpClient c = m_listener.AcceptTcpClient(); new Thread(() => Serve(c)) { IsBackground = true }.Start(); } catch { return; } } }) { IsBackground = true }.Start();
        }

        public int Port { get { return ((IPEndPoint)m_listener.LocalEndpoint).Port; } }

        public static void Main(string[] args)
        {
            int i = Array.IndexOf(args, "--port"), d = Array.IndexOf(args, "--dir");
            SmtpServer s = new SmtpServer(i >= 0 ? int.Parse(args[i + 1]) : 2525, d >= 0 ? args[d + 1] : null);
            Console.WriteLine("SMTP stand-in on port {0}; Enter stops it.", s.Port);
            Console.ReadLine();
            s.Stop();
        }

        public void Stop() { m_listener.Stop(); }

        void Serve(TcpClient client)
        {
            using (client)
            using (var reader = new StreamReader(client.GetStream(), Encoding.UTF8))
            using (var writer = new StreamWriter(client.GetStream(), Encoding.ASCII) { NewLine = "\r\n", AutoFlush = true })
            {
                writer.WriteLine("220 localhost SMTP stand-in");
                Mail mail = new Mail();
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    string cmd = line.Length >= 4 ? line.Substring(0, 4).ToUpperInvariant() : line.ToUpperInvariant();
                    if (cmd == "HELO" || cmd == "EHLO") writer.WriteLine("250 localhost");
                    else if (cmd == "MAIL") { mail = new Mail { From = Address(line) }; writer.WriteLine("250 OK"); }
                    else if (cmd == "RCPT") { mail.To.Add(Address(line)); writer.WriteLine("250 OK"); }
                    else if (cmd == "DATA")
                    {
                        writer.WriteLine("354 End data with <CR><LF>.<CR><LF>");
                        var data = new StringBuilder();
                        while ((line = reader.ReadLine()) != null && line != ".")
                            data.AppendLine(line.StartsWith("..") ? line.Substring(1) : line);
                        mail.Data = data.ToString();
                        lock (Messages) Messages.Add(mail);
                        if (m_dir != null) File.WriteAllText(Path.Combine(m_dir, DateTime.Now.Ticks + ".eml"), mail.Data);
                        writer.WriteLine("250 OK queued");
                    }
                    else if (cmd == "QUIT") { writer.WriteLine("221 Bye"); return; }
                    else if (cmd == "RSET" || cmd == "NOOP") writer.WriteLine("250 OK");
                    else writer.WriteLine("502 Command not implemented");
                }
            }
        }

        static string Address(string line)
        {
            int a = line.IndexOf('<'), b = line.IndexOf('>');
            return a >= 0 && b > a ? line.Substring(a + 1, b - a - 1) : line.Substring(line.IndexOf(':') + 1).Trim();
        }
    }
}
