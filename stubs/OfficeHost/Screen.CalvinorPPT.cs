// Stand-in for the user at the Office application's screen: the classic toolbar buttons named are clicked, each message box an add-in shows is read out and closed, and the add-in's work on other threads is waited for.
using System;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using NetOffice.OfficeApi;

namespace OfficeHost
{
    public static class Screen
    {
        /// <summary>
        /// Shows the active document's classic "Standard" bar, and does what a user does for each
        /// of the controls named that is no ribbon control: clicks the bar's button of that caption,
        /// or double-clicks (DoubleClick) or types into (SendKeys) Excel's active cell. Gives back
        /// the arguments left for the ribbon.
        /// </summary>
        public static string[] Use(object application, string[] args)
        {
            PropertyInfo active = application.GetType().GetProperties().FirstOrDefault(p => p.Name == "ActivePresentation" || p.Name == "ActiveWorkbook");
            if (active == null)
                return args;
            object document = active.GetValue(application);
            CommandBar bar = ((CommandBars)document.GetType().GetProperty("CommandBars").GetValue(document))["Standard"];
            Func<string, bool> used = a => a == "DoubleClick" || a == "SendKeys" || bar.Controls.Items.Any(c => c.Caption == a);
            Show(bar);
            foreach (string control in args.Skip(4).Where(used).ToArray())
            {
                Console.WriteLine(control);
                if (control == "DoubleClick")
                    ((dynamic)application).DoubleClick();
                else if (control == "SendKeys")
                    ((dynamic)application).SendKeys("1");
                else
                    ((CommandBarButton)bar.Controls[control]).Execute();
                Show(bar);
            }
            return args.Take(4).Concat(args.Skip(4).Where(a => !used(a))).ToArray();
        }

        static void Show(CommandBar bar)
        {
            foreach (CommandBarButton button in bar.Controls.Items)
                Console.WriteLine("Standard: button " + button.Caption + " (" + button.TooltipText + ", " + (button.Picture == null ? "no picture" : "picture " + button.Picture.Width + "x" + button.Picture.Height) + (button.Enabled ? "" : ", disabled") + ")");
        }

        /// <summary>
        /// Reads and closes the next message box, waiting up to timeout ms; null when none comes.
        /// </summary>
        public static string NextMessageBox(int timeout)
        {
            for (int waited = 0; waited <= timeout; waited += 100)
            {
                // Mono's message box is a form that keeps its text in this field.
                Form form = Application.OpenForms.Cast<Form>().ToArray().FirstOrDefault(f => f.IsHandleCreated && f.Visible && f.GetType().Name == "MessageBoxForm");
                if (form != null)
                {
                    string box = form.Text + ": " + form.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form);
                    form.Invoke((MethodInvoker)form.Close);
                    return box;
                }
                Thread.Sleep(100);
            }
            return null;
        }

        /// <summary>
        /// Prints and closes each message box until the add-in's background work has ended for a second.
        /// </summary>
        public static void WaitForAddin()
        {
            for (int idle = 0; idle < 10; )
            {
                string box = NextMessageBox(100);
                if (box != null)
                    Console.WriteLine("MessageBox " + box);
                int available, max, io;
                ThreadPool.GetAvailableThreads(out available, out io);
                ThreadPool.GetMaxThreads(out max, out io);
                idle = box == null && available == max ? idle + 1 : 0;
            }
        }
    }
}
