using System;
using System.Collections.Generic;
using System.Data;
using System.Net;
using System.Xml;
using com.quaderel.api;
using Xunit;

namespace EMSApi.Tests
{
    /// <summary>Starts the EMS stand-in, which refuses every request, on a free loopback port.</summary>
    public sealed class StandIn : IDisposable
    {
        public readonly int Port = Configured.FreePort();
        private readonly HttpListener listener;

        public StandIn()
        {
            // Start answers on a background thread until the listener returned here is closed in
            // Dispose.
            listener = EmsServer.Program.Start(Port);
        }

        public void Dispose()
        {
            listener.Close();
        }
    }

    /// <summary>
    /// xUnit builds one StandIn for all tests in this class and disposes it after the last one.
    /// </summary>
    public class EMSWrapperTests : IClassFixture<StandIn>
    {
        /// <summary>
        /// Tokens are built from this id, so calls go out with a JSESSIONID cookie without a real
        /// sign-in.
        /// </summary>
        private const string SessionId = "0123456789abcdef0123456789ABCDEF";
        private readonly StandIn standIn;

        public EMSWrapperTests(StandIn standIn)
        {
            this.standIn = standIn;
        }

        private static string Refused(string endpoint)
        {
            return EmsServer.Program.RefusalCode + " " + endpoint + " refused: the EMS stand-in refuses every request";
        }

        // ---- sign-in and sessions ----

        private static string SignIn<T>()
        {
            EMSWrapper<T> ems = new EMSWrapper<T>();
            // verifyLogin does not throw on refusal: it returns a token with isError True and an
            // empty or null SessionId, which is why the expected line reads "True |".
            EMSToken token = ems.verifyLogin("admin", "secret");
            EMSToken session = new EMSToken(SessionId);
            return string.Join("\n", new[]
            {
                token.isError + " " + token.SessionId + "|" + token.ErrorMessage,
                Configured.Outcome(() => ems.loginByProductKey(session, "PK-1")),
                Configured.Outcome(() => ems.loginByEID(session, "EID-1")),
                Configured.Outcome(() => ems.loginByContact(session, "a@b.example", "pw")),
                Configured.Outcome(() => ems.closeSession(session)),
            });
        }

        private static void SignInJob()
        {
            // The job is looked up by the string "SignIn", so renaming SignIn breaks this job.
            Configured.OutputForm(typeof(EMSWrapperTests), "SignIn");
        }

        [Theory]
        [InlineData(typeof(string))]
        [InlineData(typeof(DataSet))]
        [InlineData(typeof(XmlDocument))]
        public void SignInIsRefusedWithTheServicesCodeAndDesc(Type form)
        {
            // The assembly-qualified name lets Type.GetType in the other domain resolve DataSet
            // and XmlDocument, which are not in mscorlib.
            string result = Configured.Run(SignInJob, form.AssemblyQualifiedName, Configured.Http(standIn.Port));
            // The expected lines are the same for every T.
            Assert.Equal(string.Join("\n", new[]
            {
                "True |verifyLogin.xml refused: the EMS stand-in refuses every request",
                Refused("loginByProductKey.xml"),
                Refused("loginByEID.xml"),
                Refused("loginByContact.xml"),
                Refused("closeSession.xml"),
            }), result);
        }

        // ---- every other call ----

        private static string OtherCalls<T>()
        {
            EMSWrapper<T> ems = new EMSWrapper<T>();
            EMSToken session = new EMSToken(SessionId);
            return string.Join("\n", new[]
            {
                Configured.Outcome(() => ems.searchProducts(session, "ns", null, null, "asc", 10, "productName", "1.0", "Widget", 1)),
                Configured.Outcome(() => ems.createEntitlement(session, new DateTime(2024, 3, 5), null, "7", null, null, "true",
                    null, false, "true", "a@b.example")),
                Configured.Outcome(() => ems.getLocales(session)),
            });
        }

        private static void OtherCallsJob()
        {
            Configured.OutputForm(typeof(EMSWrapperTests), "OtherCalls");
        }

        [Theory]
        [InlineData(typeof(string))]
        [InlineData(typeof(DataSet))]
        [InlineData(typeof(XmlDocument))]
        public void OtherCallsRaiseTheServicesRefusal(Type form)
        {
            string result = Configured.Run(OtherCallsJob, form.AssemblyQualifiedName, Configured.Http(standIn.Port));
            Assert.Equal(string.Join("\n", new[]
            {
                Refused("searchProducts.xml"), Refused("createEntitlement.xml"), Refused("getLocales.xml"),
            }), result);
        }

        private static string JsonCall<T>()
        {
            return Configured.Outcome(() => new EMSWrapper<T>().getActivationByIdV11(new EMSToken(SessionId), 7));
        }

        private static void JsonCallJob()
        {
            Configured.OutputForm(typeof(EMSWrapperTests), "JsonCall");
        }

        [Theory]
        [InlineData(typeof(Dictionary<string, object>))]
        [InlineData(typeof(DataSet))]
        [InlineData(typeof(XmlDocument))]
        public void JsonCallsRaiseTheServicesRefusal(Type form)
        {
            string result = Configured.Run(JsonCallJob, form.AssemblyQualifiedName, Configured.Http(standIn.Port));
            Assert.Equal(Refused("getActivationById.json"), result);
        }

        // ---- dateFormat ----

        [Fact]
        public void DateFormatPadsMonthAndDayAndDropsTheTime()
        {
            EMSWrapper<string> ems = new EMSWrapper<string>();
            // Month and day are padded to two digits and the time is dropped; year 987 stays three
            // digits.
            Assert.Equal("2024-03-05", ems.dateFormat(new DateTime(2024, 3, 5, 13, 45, 0)));
            Assert.Equal("987-12-28", ems.dateFormat(new DateTime(987, 12, 28)));
        }

        // ---- rules the jobs rest on ----

        [Fact]
        public void UnsupportedTypeIsRejectedWhenTheWrapperIsCreated()
        {
            // The type check happens in the constructor, so an unsupported T fails before any
            // request.
            Exception ex = Assert.Throws<Exception>(() => new EMSWrapper<int>());
            Assert.StartsWith("Invalid type for Class EMSWrapper.", ex.Message);
        }

        [Fact]
        public void SessionRejectsMethodsOtherThanGetAndPost()
        {
            // Only GET and POST pass; PUT is refused with this exact message.
            Exception ex = Assert.Throws<Exception>(() => new HTTPSession<string>("releaseInfo.xml", null, null, "PUT", false));
            Assert.Equal("Invalid HttpMethod. Valid values are GET or POST", ex.Message);
        }

        private static void NewSessionJob()
        {
            // A missing config key raises a plain Exception, which Outcome prints as "Exception "
            // plus its message.
            Configured.Output(Configured.Outcome(() => new HTTPSession<string>("releaseInfo.xml", null, null, "GET", false)));
        }

        /// <summary>
        /// The third case shows useSSL "TRUE" is read as true, so httpsPath becomes required even
        /// though httpPath is set.
        /// </summary>
        [Theory]
        [InlineData("httpPath|http://127.0.0.1:1/", "Exception useSSL key not found in config file")]
        [InlineData("useSSL|false", "Exception httpPath for EMS not defined in config file")]
        [InlineData("useSSL|TRUE|httpPath|http://127.0.0.1:1/", "Exception httpsPath for EMS not defined in config file")]
        public void SessionRejectsConfigWithoutItsPaths(string settings, string expected)
        {
            // Split turns the settings into key/value pairs; the input is null because
            // NewSessionJob is not generic.
            Assert.Equal(expected, Configured.Run(NewSessionJob, null, settings.Split('|')));
        }

        private static void SendValuesJob()
        {
            EMSWrapper<XmlDocument> ems = new EMSWrapper<XmlDocument>();
            // Goes out as a GET with userName in the query and the session cookie; loginByContact
            // with an empty token goes out as a POST form body with no cookie.
            ems.userProfile(new EMSToken(SessionId), "a b&c=d/");
            ems.loginByContact(new EMSToken(), "x+y@b.example", "p&w");
            // Nothing is returned from the job; what the test checks is what ReplyServer recorded.
            Configured.Output("");
        }

        [Fact]
        public void RequestCarriesUrlEncodedValuesAndTheSessionCookie()
        {
            using (ReplyServer server = new ReplyServer("<emsResponse><stat>ok</stat></emsResponse>"))
            {
                Configured.Run(SendValuesJob, null, Configured.Http(server.Port));
                Assert.Equal(string.Join("\n", new[]
                {
                    "GET /ems/ws/userProfile.xml?userName=a+b%26c%3dd%2f body= cookie=JSESSIONID=" + SessionId + " accept=application/vnd.ems.v12",
                    "POST /ems/ws/loginByContact.xml body=emailId=x%2by%40b.example&password=p%26w cookie= accept=application/vnd.ems.v12",
                }), string.Join("\n", server.Requests));
            }
        }

        private static string OkReply<T>()
        {
            EMSWrapper<T> ems = new EMSWrapper<T>();
            EMSToken token = ems.verifyLogin("admin", "secret");
            T reply = ems.releaseInfo(token);
            // A DataSet reply is checked by the stat cell of its first table's first row, an
            // XmlDocument by its root name, and a string by its full text.
            string text = reply is DataSet ? ((DataSet)(object)reply).Tables[0].Rows[0]["stat"].ToString()
                : reply is XmlDocument ? ((XmlDocument)(object)reply).DocumentElement.Name : reply.ToString();
            // On an ok reply the token takes its SessionId from the reply's sessionId element.
            return token.isError + " " + token.SessionId + " " + text;
        }

        private static void OkReplyJob()
        {
            Configured.OutputForm(typeof(EMSWrapperTests), "OkReply");
        }

        [Theory]
        [InlineData(typeof(string), "<emsResponse><stat>ok</stat><sessionId>" + SessionId + "</sessionId></emsResponse>")]
        [InlineData(typeof(DataSet), "ok")]
        [InlineData(typeof(XmlDocument), "emsResponse")]
        public void OkReplyGivesTheSessionAndTheReplyAsT(Type form, string expected)
        {
            string reply = "<emsResponse><stat>ok</stat><sessionId>" + SessionId + "</sessionId></emsResponse>";
            using (ReplyServer server = new ReplyServer(reply))
            {
                string result = Configured.Run(OkReplyJob, form.AssemblyQualifiedName, Configured.Http(server.Port));
                Assert.Equal("False " + SessionId + " " + expected, result);
                // Requests[1] is the releaseInfo call made after verifyLogin; it carries the
                // session id from the ok reply as its cookie.
                Assert.EndsWith("cookie=JSESSIONID=" + SessionId + " accept=application/vnd.ems.v12", server.Requests[1]);
            }
        }
    }
}
