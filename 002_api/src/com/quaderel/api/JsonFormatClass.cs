/*
 * Converts between JSON text and the four wrapper shapes, choosing the conversion by the name of
 * T. formatResponse reads a web response body and returns it as a raw string, a deserialized
 * dictionary, an XmlDocument or a DataSet. The DataSet path first builds the XmlDocument and then
 * loads it. getJsonString goes the other way, turning a dictionary, DataSet or XmlDocument of type
 * T into JSON text. The class holds no state, so one instance can serve any number of calls.
 */
using System;
using System.Linq;
using System.Xml;
using System.Data;
using Newtonsoft.Json;

namespace com.quaderel.api
{
    internal class JsonFormatClass<T>
    {
        #region formatting data sent from i-Site
        /// <summary>
        /// Reads the response body once. A T whose name marks it as a dictionary, string, DataSet
        /// or XmlDocument picks the conversion, and any other T takes the XmlDocument path as well.
        /// </summary>
        public T formatResponse(System.Net.WebResponse httpResponse)
        {
            Type t = typeof(T);
            string typeName = t.Name.ToUpper();
            if (typeName.IndexOf("DICTIONARY") > -1)
            {
                return (T)getDictionaryObjectFromJson(httpResponse);
            }
            else if (typeName.Equals("STRING"))
            {

                return (T)getJsonFromResponse(httpResponse);
            }
            else if (typeName.Equals("DATASET"))
            {
                return (T)getDataSetFromJson(httpResponse);
            }
            else if (typeName.Equals("XMLDOCUMENT"))
            {
                return (T)getXMLFromJson(httpResponse);
            }
            return (T)getXMLFromJson(httpResponse);
        }
        #endregion

        #region formatting data to be sent to i-Site
        /// <summary>
        /// The string case returns the object's text unchanged, and any T outside the four shapes
        /// yields an empty string.
        /// </summary>
        public string getJsonString(T obj)
        {
            Type t = typeof(T);
            string typeName = t.Name.ToUpper();
            if (typeName.IndexOf("DICTIONARY") > -1)
            {
                return getJsonFromDictionary(obj);
            }
            else if (typeName.Equals("STRING"))
            {
                return obj.ToString();

            }
            else if (typeName.Equals("DATASET"))
            {
                return getJsonFromDataSet(obj);
            }
            else if (typeName.Equals("XMLDOCUMENT"))
            {
                return getJsonFromXML(obj);
            }
            return "";
        }
        #endregion

        private object getDictionaryObjectFromJson(System.Net.WebResponse httpResponse)
        {
            string jsonResponse = (string)getJsonFromResponse(httpResponse);
            System.Web.Script.Serialization.JavaScriptSerializer jsSerializer = new System.Web.Script.Serialization.JavaScriptSerializer();
            // Deserializes straight into T, so T must be a dictionary type the
            // JavaScriptSerializer can fill, such as Dictionary<string, object>.
            object dictionaryObj = jsSerializer.Deserialize<T>(jsonResponse);
            return dictionaryObj;
        }
        private object getXMLFromJson(System.Net.WebResponse httpResponse)
        {
            string jsonResponse = (string)getJsonFromResponse(httpResponse);
            // Wrapping the reply as the value of a single items property gives DeserializeXmlNode
            // the one root it requires, so the XML root element is items; this also lets a
            // top-level array or an object with several properties convert.
            jsonResponse = "{items:" + jsonResponse + "}";
            XmlDocument xmlDoc = (XmlDocument)JsonConvert.DeserializeXmlNode(jsonResponse);
            return xmlDoc;
        }
        private object getDataSetFromJson(System.Net.WebResponse httpResponse)
        {
            XmlDocument xmlDoc = (XmlDocument)getXMLFromJson(httpResponse);
            XmlNodeReader nr = new XmlNodeReader(xmlDoc);
            DataSet ds = new DataSet();
            // ReadXml infers tables and columns from the element structure, and each repeated
            // element becomes a row.
            ds.ReadXml(nr);
            return ds;
        }
        private object getJsonFromResponse(System.Net.WebResponse httpResponse)
        {
            // The whole body is read as text, and closing the reader also closes the response
            // stream.
            var reader = new System.IO.StreamReader(httpResponse.GetResponseStream());
            string responseText = reader.ReadToEnd();
            reader.Close();
            return responseText;
        }


        private string getJsonFromDictionary(T dicObject)
        {
            System.Web.Script.Serialization.JavaScriptSerializer jsSerializer = new System.Web.Script.Serialization.JavaScriptSerializer();
            string jsonString = jsSerializer.Serialize(dicObject);
            return jsonString;
        }
        private string getJsonFromDataSet(T ds)
        {
            System.Web.Script.Serialization.JavaScriptSerializer jsSerializer = new System.Web.Script.Serialization.JavaScriptSerializer();
            DataSet ds1 = (DataSet)Convert.ChangeType(ds, typeof(T));
            XmlDocument doc = new XmlDocument();
            System.IO.StringWriter strWriter = new System.IO.StringWriter();
            XmlTextWriter xmlWriter = new XmlTextWriter(strWriter);
            // IgnoreSchema writes only the data, so the JSON carries no schema. The XML is then
            // reparsed, and its root element becomes the single top-level JSON property; for
            // example, a DataSet named NewDataSet gives an object with one NewDataSet property.
            ds1.WriteXml(xmlWriter, XmlWriteMode.IgnoreSchema);
            string resultXML = strWriter.ToString();
            xmlWriter.Close();
            strWriter.Close();
            doc.LoadXml(resultXML);
            string jsonString = JsonConvert.SerializeXmlNode(doc.DocumentElement);
            return jsonString;
        }
        private string getJsonFromXML(T xmlDoc)
        {
            System.Web.Script.Serialization.JavaScriptSerializer jsSerializer = new System.Web.Script.Serialization.JavaScriptSerializer();
            XmlDocument doc = (XmlDocument)Convert.ChangeType(xmlDoc, typeof(T));
            // Serializing the document element rather than the whole document leaves the XML
            // declaration out of the JSON.
            string jsonString = JsonConvert.SerializeXmlNode(doc.DocumentElement);
            return jsonString;
        }
    }
}
