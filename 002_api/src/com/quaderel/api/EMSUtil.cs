/*
 * Checks that a wrapper type has one of four supported shapes: a dictionary, a string, a DataSet
 * or an XmlDocument. It also inspects server replies in those shapes for a stat field. A stat of
 * ok returns normally and a stat of fail raises EMSException with the reply's desc and code.
 * Anything else raises a generic exception. The formEmsToken overloads pull the session id out of
 * a successful login reply in the same shapes, and joinIntegerArray turns an integer array into
 * delimited text.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Data;
using System.Xml;
using System.Reflection;
using Newtonsoft.Json;
using System.Web.Script.Serialization;


namespace com.quaderel.api
{
    internal class EMSUtil
    {
        public static void checkForEMSWrapperType(Type EMSWrapperType)
        {
            // Only the simple type name is compared, upper-cased, so DataSet and XmlDocument match
            // as DATASET and XMLDOCUMENT and the namespace plays no part.
            string typeName = EMSWrapperType.Name.ToUpper();
            // Dictionary types are matched by containment, because their generic type name carries
            // an arity suffix and never equals a plain name.
            if (typeName.IndexOf("DICTIONARY") > -1 || typeName.Equals("STRING") || typeName.Equals("DATASET") || typeName.Equals("XMLDOCUMENT"))
            {
                return;
            }
            else
            {
                throw new Exception("Invalid type for Class EMSWrapper. Valid Types are Dictionary<string,object>, DataSet, String, XMLDocument.");
            }
        }
        /// <summary>
        /// Dispatches on the runtime type of the reply to the matching HandleError overload; a
        /// reply of none of the four shapes returns without any check, and a null reply throws at
        /// GetType.
        /// </summary>
        public static void CheckForError(object result)
        {
            Type t = result.GetType();
            string typeName = t.Name.ToUpper();
            if (typeName.IndexOf("DICTIONARY") > -1)
            {
                // Any type whose name contains DICTIONARY is cast to Dictionary<string, object>,
                // so the reply must be exactly that type.
                Dictionary<string, object> tempPara = (Dictionary<string, object>)result;
                HandleError(tempPara);
                return;
            }
            else if (typeName.Equals("STRING"))
            {
                HandleError((string)result);
                return;
            }
            else if (typeName.Equals("DATASET"))
            {
                DataSet ds = (DataSet)result;
                HandleError(ds);
                return;
            }
            else if (typeName.Equals("XMLDOCUMENT"))
            {
                XmlDocument xmlDoc = (XmlDocument)result;
                HandleError(xmlDoc);
                return;
            }

        }
        /// <summary>
        /// Succeeds only when stat is ok in any letter case. A stat of fail raises EMSException
        /// built from desc and code, which must then both be present. A missing stat or any other
        /// value raises a generic exception. For example, stat Fail, code 12 and desc bad give an
        /// EMSException with errorCode 12.
        /// </summary>
        public static void HandleError(Dictionary<string, object> p)
        {
            if (p.ContainsKey("stat") && p["stat"].ToString().ToUpper().Equals("OK"))
            {
                return;
            }
            else if (p.ContainsKey("stat") && p["stat"].ToString().ToUpper().Equals("FAIL"))
            {
                throw new EMSException(p["desc"].ToString(), p["code"].ToString());
            }
            else
            {
                throw new Exception("Internal error, please contact your administrator.");
            }
        }
        public static void HandleError(string p)
        {
            // The .xml endpoints reply in XML text, read as XML; the .json endpoints in JSON.
            if (p.TrimStart().StartsWith("<"))
            {
                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.LoadXml(p);
                HandleError(xmlDoc);
                return;
            }
            // A JSON reply is read into a dictionary so the same stat, code and desc rules apply
            // to it.
            JavaScriptSerializer jsSerializer = new JavaScriptSerializer();
            Dictionary<string, object> tempDictionary = jsSerializer.Deserialize<Dictionary<string, object>>(p);
            HandleError(tempDictionary);
        }
        public static void HandleError(DataSet p)
        {
            // Only the first row of the first table is examined; a DataSet with no tables or no
            // rows is treated as an internal error.
            if (p.Tables.Count > 0 && p.Tables[0].Rows.Count > 0)
            {
                DataRow tempRow = (DataRow)p.Tables[0].Rows[0];
                if (tempRow.Table.Columns.IndexOf("stat") > -1 && tempRow["stat"].ToString().ToUpper().Equals("OK"))
                {
                    return;
                }
                else if (tempRow.Table.Columns.IndexOf("stat") > -1 && tempRow["stat"].ToString().ToUpper().Equals("FAIL"))
                {
                    throw new EMSException(tempRow["desc"].ToString(), tempRow["code"].ToString());
                }
                else
                {
                    throw new Exception("Internal error, please contact your administrator.");
                }
            }
            else
            {
                throw new Exception("Internal error, please contact your administrator.");
            }
        }
        public static void HandleError(XmlDocument xmlDoc)
        {
            if (xmlDoc == null)
            {
                throw new Exception("Internal error, please contact your administrator.");
            }
            // Each list gathers matching elements anywhere in the document and only the first of
            // each is read, so the earliest stat, code and desc in document order decide the
            // outcome.
            XmlNodeList nlstatus = xmlDoc.GetElementsByTagName("stat");
            XmlNodeList nlCode = xmlDoc.GetElementsByTagName("code");
            XmlNodeList nlDesc = xmlDoc.GetElementsByTagName("desc");
            if (nlstatus != null && nlstatus.Item(0).InnerText.ToUpper().Equals("OK"))
            {
                return;
            }
            else if (nlstatus != null && nlstatus.Item(0).InnerText.ToUpper().Equals("FAIL"))
            {
                throw new EMSException(nlDesc.Item(0).InnerText, (nlCode.Item(0).InnerText));
            }
            else
            {
                throw new Exception("Internal error, please contact your administrator.");
            }
        }
        /// <summary>
        /// Returns the 32 characters that start ten characters after the first sessionId, which
        /// skips the nine letters of the name and one delimiter such as the closing &gt; of the
        /// tag. The marker &lt;stat&gt;ok is matched case-sensitively, and any other reply yields
        /// an empty string.
        /// </summary>
        public static string formEmsToken(string p)
        {
            if (p.Contains("<stat>ok"))
            {
                return p.Substring(p.IndexOf("sessionId") + 10, 32);
            }
            return "";
        }
        /// <summary>
        /// Reads the SessionId column of the first row when stat is ok; otherwise, or when the
        /// DataSet is empty, returns an empty string.
        /// </summary>
        public static string formEmsToken(DataSet p)
        {
            if (p.Tables.Count > 0 && p.Tables[0].Rows.Count > 0)
            {
                DataRow tempRow = (DataRow)p.Tables[0].Rows[0];
                if (tempRow.Table.Columns.IndexOf("stat") > -1 && tempRow["stat"].ToString().ToUpper().Equals("OK"))
                {
                    return tempRow["SessionId"].ToString();
                }
            }
            return "";
        }
        /// <summary>
        /// Returns the text of the first sessionId element when the first stat reads ok in any
        /// case, else an empty string.
        /// </summary>
        public static string formEmsToken(XmlDocument xmlDoc)
        {
            XmlNodeList nlstatus = xmlDoc.GetElementsByTagName("stat");
            if (nlstatus != null && nlstatus.Item(0).InnerText.ToUpper().Equals("OK"))
            {
                return xmlDoc.GetElementsByTagName("sessionId").Item(0).InnerText;
            }
            return "";
        }


        public static Dictionary<string, string> createParameterList(MethodBase method)
        {
            ParameterInfo[] pInfo = method.GetParameters();
            foreach (ParameterInfo p in pInfo)
            {
                string name = p.Name;
                string val = Convert.ToString(p);
            }
            return null;
        }

        /// <summary>
        /// Joins the decimal forms of the integers, so {3, 14, 7} with a comma gives 3,14,7; an
        /// empty array gives an empty string.
        /// </summary>
        public static string joinIntegerArray(int[] intArray, string seperator)
        {
            if (intArray.Length == 0)
            {
                return "";
            }
            string[] strArr = Array.ConvertAll(intArray, new Converter<int, string>(convertIntegerToString));
            return string.Join(seperator, strArr);
        }
        private static string convertIntegerToString(int integer)
        {
            return integer.ToString();
        }

    }
}
