// Stand-in for evriza.exe, the PDF printer's main program: each start appends its arguments, and whether the PDF it is handed exists, to evriza.log beside it.
using System;
using System.IO;
using System.Linq;

namespace Evriza
{
    class Program
    {
        static void Main(string[] args)
        {
            string pdf = args.FirstOrDefault(a => a.EndsWith(".pdf", StringComparison.OrdinalIgnoreCase));
            string line = string.Join(" ", args) + (pdf == null ? "" : " | " + pdf + (File.Exists(pdf) ? " exists" : " is missing"));
            File.AppendAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "evriza.log"), line + Environment.NewLine);
            Console.WriteLine(line);
        }
    }
}
