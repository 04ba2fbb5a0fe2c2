using System.ComponentModel;
using System.Reflection;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// One-way bindings of an element property to a property of another object: the value is
    /// copied now and again whenever the source reports that property changed.
    /// </summary>
    internal static class BindingExtensions
    {
        public static void SetBinding(this RadObject target, RadProperty property, Binding binding)
        {
            object source = binding.Source;
            string name = binding.Path != null ? binding.Path.Path : null;
            if (source == null || string.IsNullOrEmpty(name))
            {
                return;
            }

            PropertyInfo sourceProperty = source.GetType().GetProperty(name, BindingFlags.Instance | BindingFlags.Public);
            if (sourceProperty == null)
            {
                return;
            }

            target.SetValue(property, sourceProperty.GetValue(source, null));
            INotifyPropertyChanged notifying = source as INotifyPropertyChanged;
            if (notifying != null)
            {
                notifying.PropertyChanged += (sender, e) =>
                {
                    if (string.IsNullOrEmpty(e.PropertyName) || e.PropertyName == name)
                    {
                        target.SetValue(property, sourceProperty.GetValue(source, null));
                    }
                };
            }
        }
    }
}
