using System;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Raised when a merge field turns its value into text; a handler may set the text to use instead.
    /// </summary>
    public class MergeFieldToStringConvertingEventArgs : EventArgs
    {
        public MergeFieldToStringConvertingEventArgs(MergeField field, object value, string convertedValue)
        {
            this.Field = field;
            this.Value = value;
            this.ConvertedValue = convertedValue;
        }

        public MergeField Field { get; private set; }

        public object Value { get; private set; }

        public string ConvertedValue { get; set; }
    }
}
