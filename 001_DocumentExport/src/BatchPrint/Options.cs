/*
 * Declares the command-line switches that CommandLine's parser fills from args in Program.Main.
 * Program checks the boolean switches in a fixed order, so when several are set only the first one
 * in that order runs. The string options carry the input and output paths, a file password, the
 * INI configuration path and the key that Print checks.
 */
using CommandLine;
using System.Drawing.Printing;

namespace BatchPrint
{
    public class Options
    {
        [Option('v', "verbose", Required = false, HelpText = "Set output to verbose messages.")]
        public bool Verbose { get;  set; }

        [Option("officeVer", Required = false, HelpText = "")]
        public bool OfficeVer { get; set; }

        [Option("page", Required = false, HelpText = "")]
        public bool Page { get; set; }

        [Option("print", Required = false, HelpText = "")]
        public bool Print { get; set; }

        [Option("listPrinter", Required = false, HelpText = "")]
        public bool ListPrinter { get; set; }

        [Option("2pdf", Required = false, HelpText = "")]
        public bool ToPdf { get; set; }

        [Option("listSheet", Required = false, HelpText = " ")]
        public bool ListSheet { get; set; }

        [Option('p', "password", Required = false, HelpText = "")]
        public string Password { get; set; }

        [Option('i', "infile", Required = false, HelpText = "")]
        public string InfilePath { get; set; }

        [Option('o', "outfile", Required = false, HelpText = "")]
        public string OutfilePath { get; set; }

        [Option('c', "config", Required = false, HelpText = "")]
        public string Config { get; set; }

        /// <summary>
        /// Print reads this as base64 text whose first four bytes form a time value; a null,
        /// malformed or shorter value makes Print report otherEx.
        /// </summary>
        [Option('k', "key",Required =false,HelpText ="")]
        public string Key { get; set; }
    }
}
