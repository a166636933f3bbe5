using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace PelroRen
{
    // het ini bestand van het product: <LocalAppData>\Evriza\<naam>.ini, hetzelfde bestand dat de add-in leest
    class IniFile
    {
        private string path;

        public IniFile(string name)
        {
            string map = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Evriza");
            path = Path.Combine(map, name + ".ini");
            // bestandsnamen zijn op Windows niet hoofdlettergevoelig
            if (Directory.Exists(map))
            {
                path = Directory.GetFiles(map, "*.ini").FirstOrDefault(f => String.Equals(Path.GetFileName(f), name + ".ini", StringComparison.OrdinalIgnoreCase)) ?? path;
            }
        }

        public string linivar(string section, string key, string def)
        {
            List<string> lines = read();
            int end;
            int i = find(lines, section, key, out end);
            return (i < 0) ? def : lines[i].Substring(lines[i].IndexOf('=') + 1).Trim();
        }

        public void winivar(string section, string key, string value)
        {
            List<string> lines = read();
            int end;
            int i = find(lines, section, key, out end);
            if (i >= 0) { lines[i] = key + "=" + value; }
            else if (end >= 0) { lines.Insert(end, key + "=" + value); }
            else { lines.Add("[" + section + "]"); lines.Add(key + "=" + value); }
            File.WriteAllLines(path, lines);
        }

        private List<string> read()
        {
            return File.Exists(path) ? File.ReadAllLines(path).ToList() : new List<string>();
        }

        // regel van de sleutel, of -1; end is de regel na de sectie, of -1 als de sectie er niet is
        private static int find(List<string> lines, string section, string key, out int end)
        {
            bool inside = false;
            end = -1;
            for (int i = 0; i < lines.Count; i++)
            {
                string line = lines[i].Trim();
                if (line.StartsWith("["))
                {
                    inside = String.Equals(line.Trim('[', ']').Trim(), section, StringComparison.OrdinalIgnoreCase);
                }
                else if (inside && line.Contains("=") && String.Equals(line.Substring(0, line.IndexOf('=')).Trim(), key, StringComparison.OrdinalIgnoreCase))
                {
                    return i;
                }
                if (inside && line != "") { end = i + 1; }
            }
            return -1;
        }
    }
}
