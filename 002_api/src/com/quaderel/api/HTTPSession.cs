/*
 * Sends one GET or POST to the EMS server and returns what XMLFormatClass<T>.formatResponse makes
 * of the response. The constructor checks the method and reads the base paths from the app config,
 * so a missing key fails construction rather than the request. processRequest then picks httpGet
 * or httpPost. Both build the full address from a configured path plus the relative Uri,
 * form-encode the parameters, and attach the token's session id as a JSESSIONID cookie when one is
 * present.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Configuration;
using System.Net;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using System.Net.Security;
using System.Web;

namespace com.quaderel.api
{
    internal class HTTPSession<T>
    {
        private string Uri;
        private string httpMethod;
        private Dictionary<string, string> requestParameters;
        private bool useSSL;
        private EMSToken token;
        private string httpPath;
        private string httpsPath;

        /// <summary>
        /// httpMethod must be exactly GET or POST in upper case, and anything else throws before
        /// the config is read. The useSSL argument picks the path for each request, while the
        /// config's useSSL only decides whether httpsPath must be configured.
        /// </summary>
        public HTTPSession(string Uri, Dictionary<string, string> requestParameters, EMSToken token, string httpMethod, bool useSSL)
        {
            if (!httpMethod.Equals("GET") && !httpMethod.Equals("POST"))
            {
                throw new Exception("Invalid HttpMethod. Valid values are GET or POST");
            }
            this.httpMethod = httpMethod;
            initializeHttpParameters();
            this.Uri = Uri;
            this.token = token;
            this.requestParameters = requestParameters;
            this.useSSL = useSSL;
        }

        public T processRequest()
        {
            WebResponse httpResponse;
            if (httpMethod.ToUpper().Equals("GET"))
            {
                httpResponse = httpGet();
            }
            else
            {
                httpResponse = httpPost();
            }
            XMLFormatClass<T> formatClass = new XMLFormatClass<T>();
            return formatClass.formatResponse(httpResponse);
        }

        /// <summary>
        /// Keys are written as given and only values are URL-encoded, joined by &amp;; for example
        /// a = x y and b = 1 give a=x+y&amp;b=1. Null parameters give an empty builder.
        /// </summary>
        private StringBuilder buildQueryParameters()
        {
            var sb = new StringBuilder();
            if (requestParameters != null)
            {
                foreach (KeyValuePair<string, string> param in requestParameters)
                {
                    if (sb.Length > 0)
                    {
                        sb.Append("&");
                    }
                    sb = sb.AppendFormat("{0}={1}", param.Key, HttpUtility.UrlEncode(param.Value));
                }
            }
            return sb;
        }
        /// <summary>
        /// Throws when useSSL or httpPath is missing from the config. httpsPath is required only
        /// when the config's useSSL is TRUE in any case; otherwise it falls back to httpPath, so a
        /// request with useSSL set then goes to the plain path.
        /// </summary>
        private void initializeHttpParameters()
        {
            string useSSL = ConfigurationSettings.AppSettings["useSSL"];
            if (useSSL == null)
            {
                throw new Exception("useSSL key not found in config file");
            }
            httpPath = ConfigurationSettings.AppSettings["httpPath"];
            if (httpPath == null)
            {
                throw new Exception("httpPath for EMS not defined in config file");
            }
            if (useSSL.ToUpper().Equals("TRUE"))
            {
                httpsPath = ConfigurationSettings.AppSettings["httpsPath"];
                if (httpsPath == null)
                {
                    throw new Exception("httpsPath for EMS not defined in config file");
                }
            }
            else
            {
                httpsPath = httpPath;
            }
        }
        /// <summary>
        /// Concatenates without a separator, so the configured path must carry its own trailing
        /// slash for a Uri such as verifyLogin.json to form a valid address.
        /// </summary>
        private string getCompleteURI()
        {
            if (useSSL)
            {
                return (httpsPath + Uri);
            }
            else
            {
                return (httpPath + Uri);
            }
        }

        private WebResponse httpGet()
        {
            HttpWebRequest httpGetReq;
            StringBuilder tempQuery = buildQueryParameters();
            string completeURI = getCompleteURI();
            // The ? is always added, so a request with no parameters ends in a bare ?.
            string uriAndQuery = string.Format("{0}?{1}", completeURI, tempQuery);
            httpGetReq = (HttpWebRequest)WebRequest.Create(uriAndQuery);
            httpGetReq.Method = "GET";
            httpGetReq.ContentType = "application/x-www-form-urlencoded";
            // Endpoints whose Uri does not contain .json get the vendor Accept header; JSON
            // endpoints use the default.
            if (!Uri.Contains(".json"))
            {
                httpGetReq.Accept = ("application/vnd.ems.v12");
            }
            // The session id from login is sent back as a JSESSIONID cookie so the server ties
            // this call to that session.
            if (token != null && token.SessionId != null)
            {
                httpGetReq.Headers.Add("Cookie", string.Format("JSESSIONID={0}", token.SessionId));
            }
            // GetResponse throws WebException on a failed connection or an error status, so such
            // failures surface as exceptions rather than responses.
            return httpGetReq.GetResponse();
        }
        private WebResponse httpPost()
        {
            HttpWebRequest httPostReq;
            var completeURI = getCompleteURI();
            httPostReq = (HttpWebRequest)WebRequest.Create(completeURI);
            httPostReq.Method = "POST";
            httPostReq.ContentType = "application/x-www-form-urlencoded";
            if (!Uri.Contains(".json"))
            {
                httPostReq.Accept = ("application/vnd.ems.v12");
            }
            if (token != null && token.SessionId != null)
            {
                httPostReq.Headers.Add("Cookie", string.Format("JSESSIONID={0}", token.SessionId));
            }
            else
            {
                // Without a session, the certificate check below is added to the process-wide
                // ServicePointManager callback, which then applies to every HTTPS request in the
                // process.
                ServicePointManager.ServerCertificateValidationCallback+= ValidateRemoteCertificate;
            }
            var sb = buildQueryParameters();
            // The parameters go in the body as form data; disposing the writer closes the request
            // stream, which has to happen before GetResponse.
            using (var sw = new StreamWriter(httPostReq.GetRequestStream()))
            {
                sw.Write(sb.ToString());
                sw.Close();
            }
            return httPostReq.GetResponse();
        }



        /// <summary>
        /// Accepts a server certificate only when SSL policy validation found no errors.
        /// </summary>
        private static bool ValidateRemoteCertificate(object sender, X509Certificate certificate, X509Chain chain, SslPolicyErrors policyErrors)
        {
            return policyErrors == SslPolicyErrors.None;
        }
        private static byte[] ReadStream(Stream responseStream)
        {
            var bytes = new byte[32768];
            var bytesBuffer = new byte[32768];
            using (MemoryStream memStream = new MemoryStream())
            {
                bool reading = true;
                while (reading)
                {
                    int count = responseStream.Read(bytesBuffer, 0, bytesBuffer.Length);
                    if (count <= 0)
                    {
                        bytes = memStream.ToArray();
                        reading = false;
                    }
                    else
                    {
                        memStream.Write(bytesBuffer, 0, count);
                    }
                }
            }
            return bytes;
        }




    }
}
