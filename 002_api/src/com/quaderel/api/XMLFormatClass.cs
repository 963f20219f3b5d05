using System;
using System.Linq;
using System.Xml;
using System.Data;

namespace com.quaderel.api
{
    /// <summary>
    /// Converts service replies into T, choosing the path by the upper-cased simple name of T
    /// rather than by type identity, as its twin JsonFormatClass does; a JSON reply is handed to
    /// that twin.
    /// </summary>
    internal class XMLFormatClass<T>
    {
        #region formatting data sent from i-Site
        public T formatResponse(System.Net.WebResponse httpResponse)
        {
            if (httpResponse.ContentType.ToUpper().Contains("JSON"))
            {
                return new JsonFormatClass<T>().formatResponse(httpResponse);
            }
            Type t = typeof(T);
            string typeName = t.Name.ToUpper();
            if (typeName.Equals("STRING"))
            {
                return (T)getXMLTextFromResponse(httpResponse);
            }
            else if (typeName.Equals("DATASET"))
            {
                return (T)getDataSetFromXML(httpResponse);
            }
            else if (typeName.Equals("XMLDOCUMENT"))
            {
                return (T)getXMLFromResponse(httpResponse);
            }
            // Any T not matched above is read as XML, so the cast throws InvalidCastException
            // unless T can hold an XmlDocument.
            return (T)getXMLFromResponse(httpResponse);
        }
        #endregion

        private object getXMLFromResponse(System.Net.WebResponse httpResponse)
        {
            string xmlResponse = (string)getXMLTextFromResponse(httpResponse);
            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.LoadXml(xmlResponse);
            return xmlDoc;
        }
        private object getDataSetFromXML(System.Net.WebResponse httpResponse)
        {
            // The reply's root element holds the simple elements, so it becomes the first table
            // and the reply one row of it.
            XmlDocument xmlDoc = (XmlDocument)getXMLFromResponse(httpResponse);
            XmlNodeReader nr = new XmlNodeReader(xmlDoc);
            DataSet ds = new DataSet();
            ds.ReadXml(nr);
            return ds;
        }
        private object getXMLTextFromResponse(System.Net.WebResponse httpResponse)
        {
            // The whole body is read as text and the reader is closed, which also closes the
            // response stream, so a response can be formatted only once.
            var reader = new System.IO.StreamReader(httpResponse.GetResponseStream());
            string responseText = reader.ReadToEnd();
            reader.Close();
            return responseText;
        }
    }
}
