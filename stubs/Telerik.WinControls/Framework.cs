// Stands in for the Telerik WinControls framework services: ThemeResolutionService and the theme components
// (Office2013Light, Windows8: names that resolve and apply nothing beyond what WinForms draws), the designer
// attributes and categories, Telerik.Licensing's licence provider (it issues no licence and checks nothing),
// and Telerik's notifying collections (Telerik.WinControls.Data, Telerik.Collections.Generic).
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;

namespace Telerik.WinControls
{
    /// <summary>Keeps the registered theme names and the application theme; applying a theme only sets ThemeName.</summary>
    public static class ThemeResolutionService
    {
        private static readonly HashSet<string> registered = new HashSet<string>(StringComparer.OrdinalIgnoreCase) { "ControlDefault" };

        /// <summary>
        /// Setting ApplicationThemeName only stores it here. Telerik applies this theme to every
        /// Rad control that has no ThemeName of its own, while in this stub controls keep whatever
        /// ThemeName they hold.
        /// </summary>
        public static string ApplicationThemeName { get; set; }

        public static bool AllowAnimations { get; set; } = true;

        internal static void Register(string themeName)
        {
            registered.Add(themeName);
        }

        public static bool IsThemeRegistered(string themeName)
        {
            return themeName != null && registered.Contains(themeName);
        }

        public static IEnumerable<string> GetAvailableThemeNames()
        {
            return registered;
        }

        /// <summary>Sets ThemeName on every Rad control in the tree of the given control.</summary>
        public static void ApplyThemeToControlTree(Control control, string themeName)
        {
            IComponentTreeHandler handler = control as IComponentTreeHandler;
            if (handler != null)
            {
                handler.ThemeName = themeName;
            }

            foreach (Control child in control.Controls)
            {
                ApplyThemeToControlTree(child, themeName);
            }
        }
    }

    public static class RadDesignCategory
    {
        public const string AppearanceCategory = "Appearance";
        public const string BehaviorCategory = "Behavior";
        public const string LayoutCategory = "Layout";
        public const string DataCategory = "Data";
        public const string ActionCategory = "Action";
        public const string FocusCategory = "Focus";
        public const string KeyCategory = "Key";
        public const string MouseCategory = "Mouse";
        public const string PropertyChangedCategory = "Property Changed";
        public const string StyleSheetCategory = "StyleSheet";
    }

    public static class ToolboxCategories
    {
        public const string MasterViewControls = "Telerik UI: Master Views";
        public const string Editors = "Telerik UI: Editors";
        public const string Containers = "Telerik UI: Containers";
        public const string Menus = "Telerik UI: Menus & Toolbars";
    }

    [AttributeUsage(AttributeTargets.All)]
    public sealed class VsbBrowsableAttribute : Attribute
    {
        public VsbBrowsableAttribute(bool browsable) { this.Browsable = browsable; }
        public VsbBrowsableAttribute(bool browsable, VsbBrowsableMode mode) { this.Browsable = browsable; }
        public bool Browsable { get; private set; }
    }

    public enum VsbBrowsableMode
    {
        Normal, Expanded
    }

    [AttributeUsage(AttributeTargets.Class)]
    public sealed class TelerikToolboxCategoryAttribute : Attribute
    {
        public TelerikToolboxCategoryAttribute(string category) { this.Category = category; }
        public string Category { get; private set; }
    }

    [AttributeUsage(AttributeTargets.All)]
    public sealed class RadNewItemAttribute : Attribute
    {
        public RadNewItemAttribute(string newItemName, bool addNewItem) : this(newItemName, addNewItem, true, true) { }
        public RadNewItemAttribute(string newItemName, bool addNewItem, bool allowEditItemText, bool supportsTemplates)
        {
            this.NewItemName = newItemName;
            this.AddNewItem = addNewItem;
            this.AllowEditItemText = allowEditItemText;
            this.SupportsTemplates = supportsTemplates;
        }

        public string NewItemName { get; private set; }
        public bool AddNewItem { get; private set; }
        public bool AllowEditItemText { get; private set; }
        public bool SupportsTemplates { get; private set; }
    }

    /// <summary>A design-time colour editor: the standard one.</summary>
    public class RadColorEditor : System.Drawing.Design.ColorEditor
    {
    }

    public class RadColorEditorConverter : System.Drawing.ColorConverter
    {
    }
}

namespace Telerik.WinControls.Themes
{
    /// <summary>Base of the theme components: constructing one registers its name.</summary>
    public abstract class RadThemeComponentBase : Component
    {
        /// <summary>
        /// In this stub a theme component carries only its name: constructing it or calling Load
        /// registers the name so IsThemeRegistered finds it, and no styles are loaded. Telerik's
        /// theme components load their style sheets into the theme service.
        /// </summary>
        protected RadThemeComponentBase()
        {
            ThemeResolutionService.Register(this.ThemeName);
        }

        public abstract string ThemeName { get; }

        public virtual void Load()
        {
            ThemeResolutionService.Register(this.ThemeName);
        }
    }

    public class Office2013LightTheme : RadThemeComponentBase
    {
        public Office2013LightTheme() { }
        public Office2013LightTheme(IContainer container) { container.Add(this); }
        public override string ThemeName { get { return "Office2013Light"; } }
    }

    public class Windows8Theme : RadThemeComponentBase
    {
        public Windows8Theme() { }
        public Windows8Theme(IContainer container) { container.Add(this); }
        public override string ThemeName { get { return "Windows8"; } }
    }
}

namespace Telerik.Licensing
{
    /// <summary>Named by [LicenseProvider] on the controls; it grants no licence and checks nothing.</summary>
    public class TelerikLicenseProvider : LicenseProvider
    {
        public override License GetLicense(LicenseContext context, Type type, object instance, bool allowExceptions)
        {
            return null;
        }
    }
}

namespace Telerik.WinControls.Data
{
    public enum NotifyCollectionChangedAction
    {
        Add,
        Remove,
        Replace,
        Move,
        Reset,
        Batch,
        ItemChanging,
        ItemChanged
    }

    public class NotifyCollectionChangedEventArgs : EventArgs
    {
        public NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction action) { this.Action = action; }

        public NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction action, object item, int index)
        {
            this.Action = action;
            this.NewItems = action == NotifyCollectionChangedAction.Remove ? null : new object[] { item };
            this.OldItems = action == NotifyCollectionChangedAction.Remove ? new object[] { item } : null;
            this.NewStartingIndex = index;
            this.OldStartingIndex = index;
        }

        public NotifyCollectionChangedAction Action { get; private set; }
        public System.Collections.IList NewItems { get; private set; }
        public System.Collections.IList OldItems { get; private set; }
        public int NewStartingIndex { get; private set; } = -1;
        public int OldStartingIndex { get; private set; } = -1;
    }

    public delegate void NotifyCollectionChangedEventHandler(object sender, NotifyCollectionChangedEventArgs e);

    public interface INotifyCollectionChanged
    {
        event NotifyCollectionChangedEventHandler CollectionChanged;
    }
}

namespace Telerik.Collections.Generic
{
    using Telerik.WinControls.Data;

    /// <summary>A list that reports every change through CollectionChanged.</summary>
    public class ItemNotifyCollection<T> : Collection<T>, INotifyCollectionChanged
    {
        public event NotifyCollectionChangedEventHandler CollectionChanged;

        protected override void InsertItem(int index, T item)
        {
            base.InsertItem(index, item);
            this.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, item, index));
        }

        protected override void RemoveItem(int index)
        {
            T item = this[index];
            base.RemoveItem(index);
            this.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, item, index));
        }

        protected override void SetItem(int index, T item)
        {
            base.SetItem(index, item);
            this.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Replace, item, index));
        }

        protected override void ClearItems()
        {
            base.ClearItems();
            this.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
        }

        protected virtual void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
        {
            NotifyCollectionChangedEventHandler h = this.CollectionChanged;
            if (h != null)
            {
                h(this, e);
            }
        }
    }
}

namespace Telerik.WinControls
{
    /// <summary>A drag source of the element drag-and-drop service.</summary>
    public interface ISupportDrag
    {
    }

    /// <summary>A drop target of the element drag-and-drop service.</summary>
    public interface ISupportDrop
    {
        bool AllowDrop { get; }
        void DragDrop(System.Drawing.Point dropLocation, ISupportDrag dragObject);
        bool DragOver(System.Drawing.Point currentMouseLocation, ISupportDrag dragObject);
        void DragEnter(System.Drawing.Point currentMouseLocation, ISupportDrag dragObject);
        void DragLeave(System.Drawing.Point oldMouseLocation, ISupportDrag dragObject);
    }
}
