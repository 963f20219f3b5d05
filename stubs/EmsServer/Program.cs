// Stand-in for the EMS entitlement web service, which can't be had here: it ALWAYS REFUSES.
// It listens on 127.0.0.1 at the port given as its argument and answers every request, to any
// endpoint, with a stat of fail, a code and a desc naming the endpoint, and nothing else: XML for
// the .xml endpoints, JSON for the .json ones. It grants no session, licence or data.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;
using System.Web.Script.Serialization;
using System.Xml.Linq;

namespace EmsServer
{
    public static class Program
    {
        public const string RefusalCode = "403";

        public static int Main(string[] args)
        {
            int port;
            if (args.Length != 1 || !int.TryParse(args[0], out port))
            {
                Console.Error.WriteLine("usage: EmsServer.exe PORT");
                return 2;
            }
            Start(port);
            Console.WriteLine("EMS stand-in (refuses every request) on http://127.0.0.1:{0}/", port);
            Thread.Sleep(Timeout.Infinite);
            return 0;
        }

        /// <summary>Starts listening on 127.0.0.1:port and answers on a background thread.</summary>
        public static HttpListener Start(int port)
        {
            HttpListener listener = new HttpListener();
            listener.Prefixes.Add(string.Format("http://127.0.0.1:{0}/", port));
            listener.Start();
            Thread worker = new Thread(() => Serve(listener));
            worker.IsBackground = true;
            worker.Start();
            return listener;
        }

        private static void Serve(HttpListener listener)
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try
                {
                    context = listener.GetContext();
                }
                catch (Exception)
                {
                    return; // the listener was stopped
                }
                Refuse(context);
            }
        }

        private static void Refuse(HttpListenerContext context)
        {
            using (StreamReader body = new StreamReader(context.Request.InputStream))
            {
                body.ReadToEnd();
            }
            string path = context.Request.Url.AbsolutePath;
            string endpoint = path.Substring(path.LastIndexOf('/') + 1);
            string desc = string.Format("{0} refused: the EMS stand-in refuses every request", endpoint);
            string reply;
            if (endpoint.EndsWith(".json", StringComparison.OrdinalIgnoreCase))
            {
                Dictionary<string, string> fields = new Dictionary<string, string>();
                fields.Add("stat", "fail");
                fields.Add("code", RefusalCode);
                fields.Add("desc", desc);
                context.Response.ContentType = "application/json";
                reply = new JavaScriptSerializer().Serialize(fields);
            }
            else
            {
                context.Response.ContentType = "application/xml";
                reply = new XElement("emsResponse", new XElement("stat", "fail"),
                    new XElement("code", RefusalCode), new XElement("desc", desc)).ToString();
            }
            byte[] bytes = Encoding.UTF8.GetBytes(reply);
            context.Response.ContentLength64 = bytes.Length;
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.Close();
        }
    }
}
