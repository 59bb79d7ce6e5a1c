// Stand-in for the HTTPS SMS API that SelriVo Server's SMSSender calls; not part of the product.
// It serves plain HTTP on loopback: GET <base>login?username=..&password=.. answers "user_key;session_key",
// POST <base>sms records the request (keys and JSON body) and answers {"result":"OK",...}; nothing is sent.
//   mono SmsApi.exe [--port 8025]      (base http://localhost:PORT/API/v1.0/REST/)
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;

namespace Stubs.SmsApi
{
    public class SmsApi
    {
        public class Request { public string UserKey, SessionKey, Body; }

        public readonly List<Request> Requests = new List<Request>();
        public readonly string BaseUrl;
        readonly HttpListener m_listener = new HttpListener();

        public SmsApi(int port)
        {
            BaseUrl = "http://localhost:" + port + "/API/v1.0/REST/";
            m_listener.Prefixes.Add(BaseUrl);
            m_listener.Start();
            new Thread(() => { while (true) { try { Serve(m_listener.GetContext()); } catch { if (!m_listener.IsListening) return; } } }) { IsBackground = true }.Start();
        }

        public static void Main(string[] args)
        {
            int i = Array.IndexOf(args, "--port");
            SmsApi api = new SmsApi(i >= 0 ? int.Parse(args[i + 1]) : 8025);
            Console.WriteLine("SMS API stand-in at {0}; Enter stops it.", api.BaseUrl);
            Console.ReadLine();
            api.Stop();
        }

        public void Stop() { m_listener.Stop(); }

        void Serve(HttpListenerContext context)
        {
            string path = context.Request.Url.AbsolutePath, reply;
            if (path.EndsWith("/login") && context.Request.QueryString["username"] != null)
                reply = "USERKEY;SESSIONKEY";
            else if (path.EndsWith("/sms") && context.Request.HttpMethod == "POST")
            {
                var r = new Request { UserKey = context.Request.Headers["user_key"], SessionKey = context.Request.Headers["Session_key"] };
                using (var reader = new StreamReader(context.Request.InputStream, Encoding.UTF8)) r.Body = reader.ReadToEnd();
                lock (Requests) Requests.Add(r);
                Console.WriteLine("SMS request: " + r.Body);
                reply = "{\"result\":\"OK\",\"order_id\":\"" + Requests.Count + "\",\"total_sent\":1,\"remaining_credits\":100}";
            }
            else { context.Response.StatusCode = 404; reply = ""; }
            byte[] b = Encoding.UTF8.GetBytes(reply);
            context.Response.OutputStream.Write(b, 0, b.Length);
            context.Response.Close();
        }
    }
}
