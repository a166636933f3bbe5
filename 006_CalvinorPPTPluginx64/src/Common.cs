/*
 * Static helpers for the add-in: setting lookup in officePlugin.config beside the assembly,
 * loading ribbon XML from resources, and building the share-link text.
 */
using System.Text;
using System.Reflection;
using System.Xml;
using System.Xml.XPath;
using System.Xml.Xsl;
using System.IO;
using System.Windows;
using System.Windows.Forms;

namespace CalvinorPPTPlugin_x64
{
    public class Common
    {
        /// <summary>
        /// Joins url, password and expiry with fixed labels and single spaces; a null argument
        /// becomes empty text, so the result always contains at least the labels.
        /// </summary>
        public static string GetLinks(string url, string passwd, string datetime)
        {

            string fullname = string.Empty;


            fullname = url + " " + "密码:" + passwd + " " + "过期时间:" + datetime;


            return fullname;

        }


        /// <summary>
        /// Reloads the file on every call, so edits take effect without a restart but each lookup
        /// reads the disk. Only direct children of the root's appSettings element are checked, and
        /// the first whose key matches exactly, case included, wins; a missing file, a missing
        /// appSettings element or an unmatched key all give string.Empty.
        /// </summary>
        public static string GetConfigValue(string keyName)
        {
            try
            {
                string fileName = Path.Combine(
                Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location.ToString()),
                "officePlugin.config");
                XmlDocument doc = new XmlDocument();
                // With no resolver, external entities and DTD references are not fetched while
                // loading.
                doc.XmlResolver = null;
                doc.Load(fileName);
                XmlElement rsEle = (XmlElement)doc.DocumentElement.SelectSingleNode("appSettings");
                foreach (var node in rsEle.ChildNodes)
                {
                    XmlElement ele = node as XmlElement;
                    if (ele != null && ele.GetAttribute("key") == keyName)
                        return ele.GetAttribute("value");
                }


                return string.Empty;

            }
            catch
            {
                return string.Empty;
            }
        }



        /// <summary>
        /// Loads the named string resource and writes it back out indented; Position is reset to 0
        /// before reading because writing left the stream at its end.
        /// </summary>
        public static string ConvertXmlToString(string xmlResName)
        {
            XmlDocument doc = new System.Xml.XmlDocument();
            doc.XmlResolver = null;
            doc.LoadXml(global::CalvinorPPTPlugin_x64.Properties.Resources.ResourceManager.GetObject(xmlResName) as string);

            System.IO.MemoryStream ms = new MemoryStream();
            XmlTextWriter writer = new XmlTextWriter(ms, null);
            writer.Formatting = System.Xml.Formatting.Indented;
            doc.Save(writer);
            System.IO.StreamReader sr = new StreamReader(ms, System.Text.Encoding.UTF8);
            ms.Position = 0;
            string rsXml = sr.ReadToEnd();
            sr.Close();
            ms.Close();

            return rsXml;

        }
    }
}
