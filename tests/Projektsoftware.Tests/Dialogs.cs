using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace Projektsoftware.Tests
{
    /// <summary>
    /// Answers the modal dialogs a handler opens, as a user would, and records the message boxes' texts.
    /// A file dialog gets the next path, a message box the next button, any other form the next action.
    /// </summary>
    internal class Dialogs : IDisposable
    {
        public readonly List<string> Messages = new List<string>();
        public readonly Queue<string> Paths = new Queue<string>();
        public readonly Queue<DialogResult> Buttons = new Queue<DialogResult>();
        public readonly Queue<Action<Form>> Forms = new Queue<Action<Form>>();
        private readonly Timer timer = new Timer { Interval = 200 };
        private readonly HashSet<Form> known;

        public Dialogs()
        {
            known = new HashSet<Form>(Application.OpenForms.Cast<Form>());
            timer.Tick += (s, e) => Answer();
            timer.Start();
        }

        private void Answer()
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
            {
                if (known.Contains(f) || !f.Visible) continue;
                known.Add(f);
                string type = f.GetType().Name;
                if (type == "MessageBoxForm")
                {
                    Messages.Add((string)f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f));
                    f.DialogResult = Buttons.Count > 0 ? Buttons.Dequeue() : DialogResult.OK;
                }
                else if (f.AcceptButton != null && f.ActiveControl is ComboBox && Paths.Count > 0)
                {
                    f.ActiveControl.Text = Paths.Dequeue();
                    f.AcceptButton.PerformClick();
                }
                else if (Forms.Count > 0)
                {
                    Forms.Dequeue()(f);
                }
            }
        }

        /// <summary>Lets queued events and timer ticks run for a while.</summary>
        public static void Pump(int Milliseconds)
        {
            DateTime end = DateTime.Now.AddMilliseconds(Milliseconds);
            while (DateTime.Now < end)
            {
                Application.DoEvents();
                System.Threading.Thread.Sleep(20);
            }
        }

        public void Dispose()
        {
            timer.Stop();
            timer.Dispose();
        }
    }
}
