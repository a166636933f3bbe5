/*
 * Helpers for DocumentConverter's settings: a line-by-line reader that returns one key's value
 * from a named section of a UTF-16 file, a centimetre-to-point conversion, and a test of the
 * highest page number in a range text against a page count.
 */
using Resources;
using System;
using System.IO;
using System.Text;

namespace DocumentExport
{
    class IniReader
    {
        /// <summary>
        /// True when the highest number in pagerange exceeds end. A comma part that is not one
        /// integer is split on '-' and each piece that parses counts, so 1-3,8 gives 8, 2- gives 2,
        /// and text with no numbers gives 0.
        /// </summary>
        public static bool PageCountExceeds(string pagerange, int end)
        {
            string[] pages = pagerange.ToString().Split(',');
            int values = 0;
            foreach (string page in pages)
            {
                int s;
                if (int.TryParse(page, out s))
                {
                    if (values < s)
                    {
                        values = s;
                    }
                }
                else
                {
                    string[] p = page.Split('-');
                    foreach (string pp in p)
                    {
                        int d;
                        if (int.TryParse(pp, out d))
                        {
                            if (values < d)
                            {
                                values = d;
                            }
                        }
                    }
                }
            }
            if (end < values)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// 72 points per inch and 2.54 cm per inch, so 2.54 gives 72 and 1 gives about 28.35.
        /// </summary>
        public static float PointsFromCentimeters(float cm)
        {
            return (float)(cm / 2.54 * 72.0);
        }

        /// <summary>
        /// Returns the text after the first '=' on the first matching line, untrimmed. Section
        /// names compare exactly and case-sensitively, and a later section of the same name is
        /// searched as well. A missing file, an absent key or any read error gives null.
        /// </summary>
        public static string ReadIniValue(string path, string sectionName, string keyName)
        {
            string lastData = null;

            try
            {
                using (StreamReader sr = new StreamReader(path, Encoding.Unicode))
                {
                    string stream;
                    bool nowSection = false;

                    while ((stream = sr.ReadLine()) != null)
                    {
                        // Only leading spaces go, so a header line with trailing spaces is not
                        // seen as a header.
                        stream = stream.TrimStart();
                        if (string.IsNullOrEmpty(stream) || stream.StartsWith(StringTable.LookupText77()))
                            continue;  // Comment
                        if (stream.StartsWith(StringTable.LookupText78()) && stream.EndsWith(StringTable.LookupText79()))
                        {
                            if (stream.Substring(1, stream.Length - 2) == sectionName)  // Section
                            {
                                nowSection = true;
                            }
                            else
                            {
                                nowSection = false;
                            }
                        }
                        else if (nowSection)
                        {
                            int indexer = stream.IndexOf('=');
                            // indexer > 0 skips lines that have no '=' or that start with one.
                            if (indexer > 0 && stream.Substring(0, indexer).Trim() == keyName)  // Variable
                            {
                                lastData = stream.Substring(indexer + 1);
                                break;
                            }
                        }
                    }
                }
            }
            catch (Exception)
            {
            }

            return lastData;
        }
    }
}
