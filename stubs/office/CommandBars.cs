// Stand-in for office.dll (Microsoft.Office.Core), the Office command bars: each Office window (an Outlook explorer or
// inspector) owns a CommandBars collection; a bar holds buttons, and a button's Execute() raises its Click event as a
// click on it in the window does. Collections are 1-based as in Office. Only the members the suite's callers use.
using System;
using System.Collections.Generic;

namespace Microsoft.Office.Core
{
    public enum MsoBarPosition { msoBarLeft = 0, msoBarTop = 1, msoBarRight = 2, msoBarBottom = 3, msoBarFloating = 4, msoBarPopup = 5, msoBarMenuBar = 6 }

    public enum MsoControlType { msoControlCustom = 0, msoControlButton = 1, msoControlEdit = 2, msoControlDropdown = 3, msoControlComboBox = 4, msoControlPopup = 10 }

    public enum MsoButtonStyle { msoButtonAutomatic = 0, msoButtonIcon = 1, msoButtonCaption = 2, msoButtonIconAndCaption = 3 }

    public delegate void _CommandBarButtonEvents_ClickEventHandler(CommandBarButton Ctrl, ref bool CancelDefault);

    /// <summary>The command bars of one window; Parent is the window.</summary>
    public class CommandBars
    {
        private readonly List<CommandBar> bars = new List<CommandBar>();

        public CommandBars(object parent) { Parent = parent; }

        public object Parent { get; private set; }

        public int Count { get { return bars.Count; } }

        /// <summary>A bar by its 1-based position or by its name.</summary>
        public CommandBar this[object Index]
        {
            get
            {
                var name = Index as string;
                if (name != null) return bars.Find(b => b.Name == name) ?? throw new ArgumentException("No command bar named " + name);
                return bars[Convert.ToInt32(Index) - 1];
            }
        }

        public CommandBar Add(object Name = null, object Position = null, object MenuBar = null, object Temporary = null)
        {
            var bar = new CommandBar(this, Convert.ToString(Name), Position == null ? MsoBarPosition.msoBarTop : (MsoBarPosition)Position);
            bars.Add(bar);
            return bar;
        }
    }

    public class CommandBar
    {
        internal CommandBar(CommandBars owner, string name, MsoBarPosition position)
        {
            Parent = owner.Parent;
            Name = name;
            Position = position;
            Controls = new CommandBarControls(this);
        }

        public string Name { get; set; }
        public bool Visible { get; set; }
        public MsoBarPosition Position { get; set; }
        public CommandBarControls Controls { get; private set; }
        /// <summary>The window the bar belongs to.</summary>
        public object Parent { get; private set; }
    }

    public class CommandBarControls
    {
        private readonly CommandBar bar;
        private readonly List<CommandBarControl> controls = new List<CommandBarControl>();

        internal CommandBarControls(CommandBar bar) { this.bar = bar; }

        public int Count { get { return controls.Count; } }

        public CommandBarControl this[object Index] { get { return controls[Convert.ToInt32(Index) - 1]; } }

        /// <summary>Adds a control; Before is the 1-based position it is put at (the end when missing).</summary>
        public CommandBarControl Add(object Type = null, object Id = null, object Parameter = null, object Before = null, object Temporary = null)
        {
            var type = Type == null ? MsoControlType.msoControlButton : (MsoControlType)Type;
            if (type != MsoControlType.msoControlButton) throw new NotSupportedException("This Office has buttons only.");
            var button = new CommandBarButton(bar) { Parameter = Convert.ToString(Parameter) };
            var at = Before == null ? controls.Count : Math.Min(Convert.ToInt32(Before) - 1, controls.Count);
            controls.Insert(at, button);
            return button;
        }
    }

    public abstract class CommandBarControl
    {
        protected CommandBarControl(CommandBar parent) { Parent = parent; }

        public string Caption { get; set; }
        public string TooltipText { get; set; }
        public string Tag { get; set; }
        public string Parameter { get; set; }
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        public CommandBar Parent { get; private set; }

        /// <summary>Runs the control as a click on it does.</summary>
        public abstract void Execute();
    }

    public class CommandBarButton : CommandBarControl
    {
        internal CommandBarButton(CommandBar parent) : base(parent) { }

        public int FaceId { get; set; }
        public MsoButtonStyle Style { get; set; }
        public stdole.IPictureDisp Picture { get; set; }
        public stdole.IPictureDisp Mask { get; set; }

        public event _CommandBarButtonEvents_ClickEventHandler Click;

        public override void Execute()
        {
            var cancel = false;
            Click?.Invoke(this, ref cancel);
        }
    }
}
