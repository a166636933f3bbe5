// Stand-in for NetOffice.OfficeApi's classic command bars (Office 2007 and before): a bar's buttons, found by caption, and their click.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace NetOffice.OfficeApi.Enums
{
    public enum MsoControlType { msoControlButton = 1 }
    public enum MsoButtonStyle { msoButtonIconAndCaption = 3 }
}

namespace NetOffice.OfficeApi
{
    public delegate void CommandBarButton_ClickEventHandler(CommandBarButton Ctrl, ref bool CancelDefault);

    public partial class CommandBars
    {
        readonly Dictionary<string, CommandBar> bars = new Dictionary<string, CommandBar>();

        public CommandBar this[object Index]
        {
            get
            {
                if (!bars.ContainsKey((string)Index)) bars[(string)Index] = new CommandBar();
                return bars[(string)Index];
            }
        }
    }

    public partial class CommandBar
    {
        public CommandBarControls Controls { get; } = new CommandBarControls();
    }

    public partial class CommandBarControls
    {
        public readonly List<CommandBarControl> Items = new List<CommandBarControl>();

        /// <summary>
        /// A control by its caption; as in Office, one that is not there throws.
        /// </summary>
        public CommandBarControl this[object Index]
        {
            get
            {
                CommandBarControl control = Items.Find(c => c.Caption == (string)Index);
                if (control == null) throw new COMException("Invalid index.");
                return control;
            }
        }

        public CommandBarControl Add(object Type, object Id, object Parameter, object Before, object Temporary)
        {
            CommandBarControl control = new CommandBarButton();
            Items.Add(control);
            return control;
        }
    }

    public partial class CommandBarControl
    {
        public string Caption { get; set; }
        public string TooltipText { get; set; }
        public bool Enabled { get; set; } = true;
    }

    public partial class CommandBarButton : CommandBarControl
    {
        public Enums.MsoButtonStyle Style { get; set; }
        public stdole.IPictureDisp Picture { get; set; }

        public event CommandBarButton_ClickEventHandler ClickEvent;

        /// <summary>
        /// Clicks the button, as a user does.
        /// </summary>
        public void Execute()
        {
            bool cancel = false;
            if (Enabled && ClickEvent != null) ClickEvent(this, ref cancel);
        }
    }
}
