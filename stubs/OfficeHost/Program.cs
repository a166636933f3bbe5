// Stand-in for an Office application that loads a COM add-in: it registers the add-in, or opens a document, connects the add-in, loads its ribbon and calls the ribbon's callbacks for the controls it is given.
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Xml.Linq;
using NetOffice.OfficeApi;
using NetOffice.Tools;

namespace OfficeHost
{
    class Program
    {
        /// <summary>
        /// Each application's document collection and the ribbon id it asks GetCustomUI for.
        /// </summary>
        static readonly string[][] Applications =
        {
            new[] { "Word", "Documents", "Microsoft.Word.Document" },
            new[] { "Excel", "Workbooks", "Microsoft.Excel.Workbook" },
            new[] { "PowerPoint", "Presentations", "Microsoft.PowerPoint.Presentation" }
        };

        static object addin;
        static XElement ribbon;
        static string[] controls;

        [STAThread]
        static int Main(string[] args)
        {
            if (args.Length >= 3 && (args[0] == "/register" || args[0] == "/unregister"))
            {
                // As regasm does: the add-in's own register or unregister functions get its type.
                Type type = Assembly.LoadFrom(args[1]).GetType(args[2], true);
                Type attribute = args[0] == "/register" ? typeof(ComRegisterFunctionAttribute) : typeof(ComUnregisterFunctionAttribute);
                foreach (MethodInfo method in type.GetMethods(BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.FlattenHierarchy).Where(m => m.IsDefined(attribute)))
                {
                    Console.WriteLine(method.Name);
                    method.Invoke(null, new object[] { type });
                }
                return 0;
            }
            string[] office = args.Length >= 4 ? Applications.FirstOrDefault(a => a[0] == args[2]) : null;
            if (office == null)
            {
                Console.Error.WriteLine("usage: OfficeHost.exe /register|/unregister ADDIN.dll CLASS");
                Console.Error.WriteLine("       OfficeHost.exe ADDIN.dll CLASS Word|Excel|PowerPoint DOCUMENT [CONTROL[=ITEM] ...]");
                return 2;
            }

            object application = Activator.CreateInstance(Type.GetType("NetOffice." + office[0] + "Api.Application, NetOffice", true));
            object documents = application.GetType().GetProperty(office[1]).GetValue(application);
            ((dynamic)documents).Open(args[3]);

            // As Office does, the add-in's own folder serves the assemblies it needs.
            string folder = Path.GetDirectoryName(Path.GetFullPath(args[0]));
            AppDomain.CurrentDomain.AssemblyResolve += (sender, e) =>
                File.Exists(Path.Combine(folder, new AssemblyName(e.Name).Name + ".dll")) ? Assembly.LoadFrom(Path.Combine(folder, new AssemblyName(e.Name).Name + ".dll")) : null;
            addin = Activator.CreateInstance(Assembly.LoadFrom(args[0]).GetType(args[1], true));
            IDTExtensibility2 extensibility = (IDTExtensibility2)addin;
            Array custom = new object[0];
            Console.WriteLine("OnConnection");
            extensibility.OnConnection(application, ext_ConnectMode.ext_cm_Startup, null, ref custom);
            Console.WriteLine("OnAddInsUpdate");
            extensibility.OnAddInsUpdate(ref custom);
            Console.WriteLine("OnStartupComplete");
            extensibility.OnStartupComplete(ref custom);
            args = Screen.Use(application, args);

            string xml = ((IRibbonExtensibility)addin).GetCustomUI(office[2]);
            Console.WriteLine("GetCustomUI: " + xml);
            if (!string.IsNullOrEmpty(xml))
            {
                ribbon = XElement.Parse(xml);
                controls = args.Skip(4).Select(c => c.Split('=')[0]).ToArray();
                if (ribbon.Attribute("onLoad") != null)
                    Call(ribbon, ribbon.Attribute("onLoad").Value, null);
                // The ribbon is shown: the given controls' get callbacks are asked, then each is used.
                foreach (string control in controls)
                    Show(control);
                foreach (string control in args.Skip(4))
                {
                    string[] choice = control.Split(new[] { '=' }, 2);
                    XElement element = Find(choice[0]);
                    if (element.Attribute("onAction") != null)
                        Call(element, element.Attribute("onAction").Value, choice.Length > 1 ? choice[1] : null);
                }
            }

            Screen.WaitForAddin();
            Console.WriteLine("OnBeginShutdown");
            extensibility.OnBeginShutdown(ref custom);
            Console.WriteLine("OnDisconnection");
            extensibility.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, ref custom);
            return 0;
        }

        static XElement Find(string id)
        {
            return ribbon.Descendants().First(e => (string)e.Attribute("id") == id);
        }

        /// <summary>
        /// Asks every get callback of the control, as Office does to draw it.
        /// </summary>
        static void Show(string id)
        {
            XElement element = Find(id);
            foreach (XAttribute callback in element.Attributes().Where(a => a.Name.LocalName.StartsWith("get")))
                Call(element, callback.Value, null);
        }

        /// <summary>
        /// Calls the add-in's callback with what Office hands it: the ribbon, the control, and for
        /// a choice the chosen item's id and index (a toggle is pressed unless "false" is chosen).
        /// </summary>
        static void Call(XElement element, string callback, string choice)
        {
            string id = (string)element.Attribute("id");
            int index = element.Elements().Where(e => e.Name.LocalName == "item").Select(e => (string)e.Attribute("id")).ToList().IndexOf(choice);
            MethodInfo method = addin.GetType().GetMethods().First(m => m.Name == callback && m.GetParameters().Length > 0);
            object[] values = method.GetParameters().Select(p =>
                p.ParameterType == typeof(IRibbonUI) ? new Ribbon() :
                p.ParameterType == typeof(IRibbonControl) ? new Control(id) :
                p.ParameterType == typeof(string) ? choice :
                p.ParameterType == typeof(int) ? index :
                (object)(choice != "false")).ToArray();
            if (method.ReturnType == typeof(void))
                Console.WriteLine((id ?? "ribbon") + " " + callback + (choice == null ? "" : " " + choice));
            object result = method.Invoke(addin, values);
            stdole.IPictureDisp picture = result as stdole.IPictureDisp;
            if (method.ReturnType != typeof(void))
                Console.WriteLine(id + " " + callback + ": " + (picture != null ? "picture " + picture.Width + "x" + picture.Height : result ?? "null"));
        }

        class Control : IRibbonControl
        {
            public Control(string id)
            {
                Id = id;
            }

            public string Id { get; private set; }
        }

        /// <summary>
        /// An invalidated control is drawn again, which asks its get callbacks again.
        /// </summary>
        class Ribbon : IRibbonUI
        {
            public void Invalidate()
            {
                Console.WriteLine("Invalidate");
                foreach (string control in controls)
                    Show(control);
            }

            public void InvalidateControl(string ControlID)
            {
                Console.WriteLine("InvalidateControl " + ControlID);
                Show(ControlID);
            }
        }
    }
}
