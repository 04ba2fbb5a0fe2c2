// Stands in for the Telerik WinControls keyboard shortcuts (Telerik.WinControls): RadShortcut, RadShortcutCollection,
// IShortcutProvider, RadShortcutManager and their event arguments. The manager filters the application's key-down
// messages, follows multi-key sequences and calls the providers whose shortcut the keys complete.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows.Forms;

namespace Telerik.WinControls
{
    /// <summary>A modifier combination plus a sequence of keys, e.g. Ctrl + C, or Ctrl + K, D.</summary>
    public class RadShortcut
    {
        public RadShortcut() : this(Keys.None) { }

        public RadShortcut(Keys modifiers, params Keys[] mappings)
        {
            this.Modifiers = modifiers;
            this.KeyMappings = new List<Keys>(mappings ?? new Keys[0]);
        }

        public Keys Modifiers { get; set; }

        public List<Keys> KeyMappings { get; private set; }

        public bool Ctrl { get { return (this.Modifiers & Keys.Control) == Keys.Control; } }
        public bool Alt { get { return (this.Modifiers & Keys.Alt) == Keys.Alt; } }
        public bool Shift { get { return (this.Modifiers & Keys.Shift) == Keys.Shift; } }

        /// <summary>True when the keys pressed so far are the whole sequence (complete) or its beginning.</summary>
        internal bool Matches(Keys modifiers, IList<Keys> pressed, out bool complete)
        {
            complete = false;
            if (modifiers != this.Modifiers || pressed.Count == 0 || pressed.Count > this.KeyMappings.Count)
            {
                return false;
            }

            for (int i = 0; i < pressed.Count; i++)
            {
                if (pressed[i] != this.KeyMappings[i])
                {
                    return false;
                }
            }

            complete = pressed.Count == this.KeyMappings.Count;
            return true;
        }

        public override string ToString()
        {
            List<string> parts = new List<string>();
            if (this.Ctrl) { parts.Add("Ctrl"); }
            if (this.Shift) { parts.Add("Shift"); }
            if (this.Alt) { parts.Add("Alt"); }
            foreach (Keys k in this.KeyMappings)
            {
                parts.Add(k.ToString());
            }

            return string.Join("+", parts.ToArray());
        }
    }

    public interface IShortcutProvider
    {
        RadShortcutCollection Shortcuts { get; }
        void OnPartialShortcut(PartialShortcutEventArgs e);
        void OnShortcut(ShortcutEventArgs e);
        void OnShortcutsChanged();
    }

    /// <summary>The shortcuts of one provider; every change tells the provider.</summary>
    public class RadShortcutCollection : Collection<RadShortcut>
    {
        private readonly IShortcutProvider owner;

        public RadShortcutCollection(IShortcutProvider owner)
        {
            this.owner = owner;
        }

        public IShortcutProvider Owner { get { return this.owner; } }

        protected override void InsertItem(int index, RadShortcut item)
        {
            base.InsertItem(index, item);
            this.Changed();
        }

        protected override void RemoveItem(int index)
        {
            base.RemoveItem(index);
            this.Changed();
        }

        protected override void SetItem(int index, RadShortcut item)
        {
            base.SetItem(index, item);
            this.Changed();
        }

        protected override void ClearItems()
        {
            base.ClearItems();
            this.Changed();
        }

        private void Changed()
        {
            if (this.owner != null)
            {
                this.owner.OnShortcutsChanged();
            }
        }
    }

    public class ShortcutEventArgs : HandledEventArgs
    {
        public ShortcutEventArgs(Control focusedControl, RadShortcut shortcut)
        {
            this.FocusedControl = focusedControl;
            this.Shortcut = shortcut;
        }

        public Control FocusedControl { get; private set; }
        public RadShortcut Shortcut { get; private set; }
    }

    public class PartialShortcutEventArgs : ShortcutEventArgs
    {
        public PartialShortcutEventArgs(Control focusedControl, RadShortcut shortcut, List<Keys> keys) : base(focusedControl, shortcut)
        {
            this.Keys = keys;
        }

        public List<Keys> Keys { get; private set; }

        /// <summary>Set by a provider that wants the following keys to complete the sequence.</summary>
        public bool Collecting { get; set; }
    }

    /// <summary>Watches the application's key-down messages and calls the providers' shortcuts.</summary>
    public sealed class RadShortcutManager : IMessageFilter
    {
        private const int WM_KEYDOWN = 0x100;
        private const int WM_SYSKEYDOWN = 0x104;

        private static readonly RadShortcutManager instance = new RadShortcutManager();
        private readonly List<IShortcutProvider> providers = new List<IShortcutProvider>();
        private readonly List<Keys> pressed = new List<Keys>();
        private Keys pressedModifiers;
        private bool filtering;

        private RadShortcutManager() { }

        public static RadShortcutManager Instance { get { return instance; } }

        public bool Enabled { get; set; } = true;

        public void AddShortcutProvider(IShortcutProvider provider)
        {
            if (!this.providers.Contains(provider))
            {
                this.providers.Add(provider);
            }

            if (!this.filtering)
            {
                Application.AddMessageFilter(this);
                this.filtering = true;
            }
        }

        public void RemoveShortcutProvider(IShortcutProvider provider)
        {
            this.providers.Remove(provider);
            if (this.providers.Count == 0 && this.filtering)
            {
                Application.RemoveMessageFilter(this);
                this.filtering = false;
            }
        }

        public bool ContainsShortcutProvider(IShortcutProvider provider)
        {
            return this.providers.Contains(provider);
        }

        public bool PreFilterMessage(ref Message m)
        {
            if (!this.Enabled || (m.Msg != WM_KEYDOWN && m.Msg != WM_SYSKEYDOWN))
            {
                return false;
            }

            Keys key = (Keys)(m.WParam.ToInt64() & 0xFFFF);
            return this.ProcessKey(key, Control.ModifierKeys, Control.FromHandle(m.HWnd));
        }

        /// <summary>Adds the key to the sequence under way; true when a provider handled a shortcut or partial shortcut.</summary>
        internal bool ProcessKey(Keys key, Keys modifiers, Control focused)
        {
            if (key == Keys.ControlKey || key == Keys.ShiftKey || key == Keys.Menu || key == Keys.LControlKey || key == Keys.RControlKey
                || key == Keys.LShiftKey || key == Keys.RShiftKey || key == Keys.LMenu || key == Keys.RMenu)
            {
                return false;
            }

            if (this.pressed.Count > 0 && modifiers != this.pressedModifiers)
            {
                this.pressed.Clear();
            }

            this.pressed.Add(key);
            this.pressedModifiers = modifiers;
            bool anyPartial = false;
            foreach (IShortcutProvider provider in this.providers.ToArray())
            {
                foreach (RadShortcut shortcut in new List<RadShortcut>(provider.Shortcuts))
                {
                    bool complete;
                    if (!shortcut.Matches(modifiers, this.pressed, out complete))
                    {
                        continue;
                    }

                    if (complete)
                    {
                        ShortcutEventArgs e = new ShortcutEventArgs(focused, shortcut);
                        provider.OnShortcut(e);
                        if (e.Handled)
                        {
                            this.pressed.Clear();
                            return true;
                        }
                    }
                    else
                    {
                        PartialShortcutEventArgs e = new PartialShortcutEventArgs(focused, shortcut, new List<Keys>(this.pressed));
                        provider.OnPartialShortcut(e);
                        anyPartial |= e.Handled || e.Collecting;
                    }
                }
            }

            if (!anyPartial)
            {
                this.pressed.Clear();
            }

            return anyPartial;
        }
    }
}
