// Stand-in for the printer drivers Office prints through: a printer whose settings key (HKCU\Software\<printer>) holds an OutputFile, as the PDF printer's does, writes the document there as a PDF.
using System.IO;
using Microsoft.Win32;

namespace NetOffice
{
    public partial class OfficePackage
    {
        /// <summary>
        /// Prints to the printer as Word ("name") or Excel ("name on port") names it. Any other
        /// printer prints through the system.
        /// </summary>
        public void PrintTo(string printer)
        {
            string name = printer.Contains(" on ") ? printer.Substring(0, printer.LastIndexOf(" on ")) : printer;
            string outputFile;
            using (RegistryKey settings = Registry.CurrentUser.OpenSubKey(@"Software\" + name))
                outputFile = settings == null ? null : settings.GetValue("OutputFile") as string;
            if (outputFile == null)
            {
                Print(printer, 1, true, null, null, true);
                return;
            }
            outputFile = outputFile.Replace('\\', Path.DirectorySeparatorChar);
            Directory.CreateDirectory(Path.GetDirectoryName(outputFile));
            SavePdf(outputFile);
        }
    }
}
