using System;
using System.IO;
using System.Text;
using System.Xml;
using System.Reflection;

namespace EldaVia
{
    public class Action
    {
        public string Name { get; set; }

        public string Size { get; set; }

        public string Link { get; set; }
    }

    public class FileList
    {
        public FileList()
        {
            this.Actions = new System.Collections.Generic.List<Action>();
        }

        public System.Collections.Generic.List<Action> Actions { get; set; }

        public string Link { get; set; }
    }



    public class Common
    {
        /// <summary>
        /// Builds "url 密码:pw 过期时间:date". The password part is left out when passwd is empty, and
        /// the expiry part only when the string so far is empty, as in a call with only empty
        /// values. A null passwd is not equal to "", so its label is still added.
        /// </summary>
        public static string GetLinks(string url,string passwd,string datetime)
        {
            string strLink = String.Empty;
            
                strLink = url;
                if (passwd != "")
                {
                    strLink += " ";
                    strLink = strLink + "密码:" + passwd;
                }
                if (strLink != "")
                {
                    strLink += " ";
                    strLink = strLink + "过期时间:" + datetime;
                }

            return strLink;

        }
        /// <summary>
        /// Reloads officePlugin.config next to the add-in assembly on every call. A missing file,
        /// missing appSettings node or missing key gives an empty string, never an exception. The
        /// first matching key wins.
        /// </summary>
        public static string GetConfigValue(string keyName)
        {
            try
            {
                // 组合目录和文件名以获取完整的文件路径
                string configPath = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location.ToString()),"officePlugin.config");
                // 创建XmlDocument对象
                XmlDocument xmlDoc = new XmlDocument();
                // With no resolver, external DTDs and entities are never fetched while loading.
                xmlDoc.XmlResolver = null;
                
                // 加载旧版.config文件
                xmlDoc.Load(configPath);
                
                // 获取appSettings节点
                XmlNode appSettingsNode = (XmlElement)xmlDoc.DocumentElement.SelectSingleNode("appSettings");
                
                // 遍历配置项，查找匹配的键
                foreach (XmlNode node in appSettingsNode.ChildNodes)
                {
                    // Comments or text nodes under appSettings are skipped.
                    XmlElement addElement = node as XmlElement;
                    if (addElement == null)
                    {
                        continue;
                    }
                    string keyValue = addElement.GetAttribute("key");
                    string valueValue = addElement.GetAttribute("value");
                    if(keyValue == keyName)
                    {
                        return valueValue;
                    }

                }
                return string.Empty;
            }
            catch (Exception ex)
            {
                return string.Empty;
            }

        }

        /// <summary>
        /// Loads an XML string resource and returns it re-indented. The resource must exist as a
        /// string, or LoadXml throws.
        /// </summary>
        public static string ConvertXmlToString(string xmlResName)
        {
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.LoadXml(EldaVia.Properties.Resources.ResourceManager.GetObject(xmlResName) as string);

            MemoryStream stream = new MemoryStream();
            XmlTextWriter writer = new XmlTextWriter(stream, null);
            writer.Formatting = Formatting.Indented;
            doc.Save(writer);
            // Reads back as UTF-8, which is what XmlTextWriter writes when the encoding is null.
            StreamReader sr = new StreamReader(stream, System.Text.Encoding.UTF8);
            stream.Position = 0;
            string xmlString = sr.ReadToEnd();
            sr.Close();
            stream.Close();

            return xmlString;
        }

    }
}
