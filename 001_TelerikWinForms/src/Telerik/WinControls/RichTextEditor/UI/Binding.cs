/*
 * Holds a binding's source object, a property path built from a string, and a mode that defaults
 * to OneWay.
 */
using System.Xaml;

namespace Telerik.WinControls.RichTextEditor.UI
{
    internal class Binding
    {
        public object Source { get; set; }
        
        private PropertyPath path;
        private PropertyBindingOptions mode = PropertyBindingOptions.OneWay;

        /// <summary>
        /// Leaves Path null until it is assigned.
        /// </summary>
        public Binding()
        { 
        }

        public Binding(string path)
        {
            this.path = new PropertyPath(path);
        }

        public PropertyPath Path
        {
            get { return this.path; }
            set { this.path = value; }
        }

        public PropertyBindingOptions Mode
        {
            get { return this.mode; }
            set { this.mode = value; }
        }
    }
}
