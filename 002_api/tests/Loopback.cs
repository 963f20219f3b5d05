using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Security;
using System.Text;
using System.Threading;

namespace EMSApi.Tests
{
    /// <summary>
    /// HTTPSession reads useSSL, httpPath and httpsPath through ConfigurationSettings.AppSettings,
    /// that is from the running AppDomain's config file. Under dotnet test that is testhost's own
    /// config, so each job runs in a fresh AppDomain whose config file the test writes.
    /// Under Mono, the first HttpUtility.UrlEncode in such a domain looks up the encoder in the web
    /// configuration, which then takes over and hides the domain's appSettings (a Mono fault seen
    /// only outside the default domain; the example, in its default domain, is not touched). Each
    /// domain therefore gets the default encoder set before the job runs.
    /// </summary>
    internal static class Configured
    {
        public static int FreePort()
        {
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            return port;
        }

        /// <summary>The plain settings: no SSL, httpPath at 127.0.0.1:port.</summary>
        public static string[] Http(int port)
        {
            return new[] { "useSSL", "false", "httpPath", string.Format("http://127.0.0.1:{0}/ems/ws/", port) };
        }

        /// <summary>
        /// Runs job in an AppDomain configured with the key/value pairs in settings; the job reads
        /// its input with Input() and hands back its result with Output().
        /// </summary>
        public static string Run(CrossAppDomainDelegate job, string input, params string[] settings)
        {
            StringBuilder config = new StringBuilder("<?xml version=\"1.0\"?><configuration><appSettings>");
            for (int i = 0; i < settings.Length; i += 2)
            {
                config.AppendFormat("<add key=\"{0}\" value=\"{1}\" />", settings[i], SecurityElement.Escape(settings[i + 1]));
            }
            config.Append("</appSettings></configuration>");
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".config");
            File.WriteAllText(path, config.ToString());
            AppDomainSetup setup = new AppDomainSetup();
            setup.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory;
            setup.ConfigurationFile = path;
            AppDomain domain = AppDomain.CreateDomain("configured", null, setup);
            try
            {
                domain.SetData("input", input);
                domain.DoCallBack(UseDefaultEncoder);
                domain.DoCallBack(job);
                return (string)domain.GetData("output");
            }
            finally
            {
                AppDomain.Unload(domain);
                File.Delete(path);
            }
        }

        private static void UseDefaultEncoder()
        {
            System.Web.Util.HttpEncoder.Current = new System.Web.Util.HttpEncoder();
        }

        public static string Input()
        {
            return (string)AppDomain.CurrentDomain.GetData("input");
        }

        public static void Output(string result)
        {
            AppDomain.CurrentDomain.SetData("output", result);
        }

        /// <summary>Calls the named static generic job of owner with T named by Input().</summary>
        public static void OutputForm(Type owner, string job)
        {
            MethodInfo method = owner.GetMethod(job, BindingFlags.NonPublic | BindingFlags.Static);
            Output((string)method.MakeGenericMethod(Type.GetType(Input())).Invoke(null, null));
        }

        /// <summary>What a call gave: the reply's type, the service's refusal, or another error.</summary>
        public static string Outcome(Func<object> call)
        {
            try
            {
                return "reply " + call().GetType().Name;
            }
            catch (com.quaderel.api.EMSException ex)
            {
                return ex.errorCode + " " + ex.errorDesc;
            }
            catch (Exception ex)
            {
                return ex.GetType().Name + " " + ex.Message;
            }
        }
    }

    /// <summary>
    /// Test double for checking how an ok reply is parsed: serves one fixed reply on a free
    /// loopback port and keeps what each request carried.
    /// </summary>
    internal sealed class ReplyServer : IDisposable
    {
        private readonly HttpListener listener = new HttpListener();
        private readonly List<string> requests = new List<string>();
        public readonly int Port = Configured.FreePort();

        public ReplyServer(string reply)
        {
            listener.Prefixes.Add(string.Format("http://127.0.0.1:{0}/", Port));
            listener.Start();
            Thread worker = new Thread(() =>
            {
                try
                {
                    while (true)
                    {
                        HttpListenerContext context = listener.GetContext();
                        string body = new StreamReader(context.Request.InputStream).ReadToEnd();
                        lock (requests)
                        {
                            requests.Add(string.Format("{0} {1} body={2} cookie={3} accept={4}", context.Request.HttpMethod,
                                context.Request.Url.PathAndQuery, body, context.Request.Headers["Cookie"], context.Request.Headers["Accept"]));
                        }
                        byte[] bytes = Encoding.UTF8.GetBytes(reply);
                        context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                        context.Response.Close();
                    }
                }
                catch (Exception)
                {
                    // the listener was closed
                }
            });
            worker.IsBackground = true;
            worker.Start();
        }

        public string[] Requests
        {
            get { lock (requests) { return requests.ToArray(); } }
        }

        public void Dispose()
        {
            listener.Close();
        }
    }
}
