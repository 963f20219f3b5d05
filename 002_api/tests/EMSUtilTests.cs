/*
 * Checks EMSUtil.HandleError on three reply forms: JSON text with stat OK passes, stat fail raises
 * EMSException carrying code and desc, and a reply with neither ok nor fail raises a plain
 * Exception with a fixed message.
 */
using System;
using System.Data;
using System.Xml;
using com.quaderel.api;
using Xunit;

namespace EMSApi.Tests
{
    public class EMSUtilTests
    {
        [Fact]
        public void JsonTextOfTheJsonEndpointsIsReadAsJson()
        {
            EMSUtil.HandleError("{\"stat\":\"OK\",\"items\":[]}");
            EMSException ex = Assert.Throws<EMSException>(() => EMSUtil.HandleError("{\"stat\":\"fail\",\"code\":\"7\",\"desc\":\"no such entitlement\"}"));
            Assert.Equal("7", ex.errorCode);
            Assert.Equal("no such entitlement", ex.errorDesc);
        }

        [Fact]
        public void ReplyWithoutOkOrFailIsAnInternalError()
        {
            XmlDocument pending = new XmlDocument();
            pending.LoadXml("<emsResponse><stat>pending</stat></emsResponse>");
            // Assert.Throws<Exception> demands exactly Exception, so an EMSException or other
            // derived exception would fail these cases.
            Action[] replies =
            {
                () => EMSUtil.HandleError(pending),
                () => EMSUtil.HandleError(new DataSet()),
                () => EMSUtil.HandleError("{\"code\":\"7\"}"),
            };
            foreach (Action reply in replies)
            {
                Assert.Equal("Internal error, please contact your administrator.", Assert.Throws<Exception>(reply).Message);
            }
        }
    }
}
