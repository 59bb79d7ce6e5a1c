// Stand-in for the HTTPS SMS service that SelriVo Server sends alarm SMS through; not part of the product.
// Plain HTTP on loopback (point the server's appSettings key SMSBaseUrl at it). GET login gives a fresh pair of
// keys "user;session"; POST sms with those keys as the user_key and Session_key headers is recorded (keys and
// JSON body, in Requests, and as .json files when a folder is given) and answered {"result":"OK",...}; other
// keys get 401.
//   mono Sms.exe [--port 8080] [--dir FOLDER]
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;

namespace Stubs.Sms
{
    public class SmsServer
    {
        public class Request { public string UserKey, SessionKey, Body; }

        public readonly List<Request> Requests = new List<Request>();
        readonly HashSet<string> m_sessions = new HashSet<string>();
        readonly HttpListener m_listener = new HttpListener();
        readonly string m_dir;
        public readonly int Port;

        public SmsServer(int port, string dir = null)
        {
            m_dir = dir;
            Port = port;
            m_listener.Prefixes.Add("http://localhost:" + port + "/");
            m_listener.Start();
            new Thread(() => { while (true) { try { Serve(m_listener.GetContext()); } catch { if (!m_listener.IsListening) return; } } }) { IsBackground = true }.Start();
        }

        public string BaseUrl { get { return "http://localhost:" + Port + "/"; } }

        public static void Main(string[] args)
        {
            int i = Array.IndexOf(args, "--port"), d = Array.IndexOf(args, "--dir");
            SmsServer s = new SmsServer(i >= 0 ? int.Parse(args[i + 1]) : 8080, d >= 0 ? args[d + 1] : null);
            Console.WriteLine("SMS stand-in on {0}; Enter stops it.", s.BaseUrl);
            Console.ReadLine();
            s.Stop();
        }

        void Serve(HttpListenerContext c)
        {
            string path = c.Request.Url.AbsolutePath.TrimEnd('/'), reply;
            c.Response.StatusCode = 200;
            if (c.Request.HttpMethod == "GET" && path.EndsWith("/login"))
            {
                reply = Guid.NewGuid().ToString("N") + ";" + Guid.NewGuid().ToString("N");
                lock (Requests) m_sessions.Add(reply);
            }
            else if (c.Request.HttpMethod == "POST" && path.EndsWith("/sms"))
            {
                var r = new Request { UserKey = c.Request.Headers["user_key"], SessionKey = c.Request.Headers["Session_key"] };
                using (var reader = new StreamReader(c.Request.InputStream, Encoding.UTF8)) r.Body = reader.ReadToEnd();
                lock (Requests)
                {
                    if (m_sessions.Contains(r.UserKey + ";" + r.SessionKey))
                    {
                        Requests.Add(r);
                        if (m_dir != null) File.WriteAllText(Path.Combine(m_dir, DateTime.Now.Ticks + ".json"), r.Body);
                        reply = "{\"result\":\"OK\",\"order_id\":\"" + Requests.Count + "\",\"total_sent\":1,\"remaining_credits\":0}";
                    }
                    else { c.Response.StatusCode = 401; reply = "{\"result\":\"UNAUTHORIZED\"}"; }
                }
            }
            else { c.Response.StatusCode = 404; reply = ""; }
            byte[] b = Encoding.UTF8.GetBytes(reply);
            c.Response.OutputStream.Write(b, 0, b.Length);
            c.Response.Close();
        }

        public void Stop()
        {
            m_listener.Stop();
        }
    }
}
