// Stands in for DataWindow .NET (Sybase.DataWindow): event arguments and handlers of DataStore and DataWindowControl.
using System;
using System.ComponentModel;

namespace Sybase.DataWindow
{
    public class BeginRetrieveEventArgs : EventArgs
    {
        public BeginRetrieveAction Action { get; set; } = BeginRetrieveAction.Continue;
    }

    public class EndRetrieveEventArgs : EventArgs
    {
        public EndRetrieveEventArgs(int rowCount) { RowCount = rowCount; }
        public int RowCount { get; }
    }

    public class RowRetrievedEventArgs : CancelEventArgs
    {
        public RowRetrievedEventArgs(int rowNumber) { RowNumber = rowNumber; }
        public int RowNumber { get; }
    }

    public delegate void RowRetrievedEventHandler(object sender, RowRetrievedEventArgs e);

    public class DataWindowCreatedEventArgs : EventArgs { }

    public class RowFocusChangedEventArgs : EventArgs
    {
        public RowFocusChangedEventArgs(int rowNumber) { RowNumber = rowNumber; }
        public int RowNumber { get; }
    }

    public class RowFocusChangingEventArgs : CancelEventArgs
    {
        public RowFocusChangingEventArgs(int currentRowNumber, int newRowNumber)
        {
            CurrentRowNumber = currentRowNumber; NewRowNumber = newRowNumber;
        }
        public int CurrentRowNumber { get; }
        public int NewRowNumber { get; }
    }

    public class ItemChangedEventArgs : EventArgs
    {
        public ItemChangedEventArgs(int rowNumber, string columnName, string data)
        {
            RowNumber = rowNumber; ColumnName = columnName; Data = data;
        }
        public int RowNumber { get; }
        public string ColumnName { get; }
        public string Data { get; }
        public ItemChangedAction Action { get; set; } = ItemChangedAction.Accept;
    }

    public class ItemFocusChangedEventArgs : EventArgs
    {
        public ItemFocusChangedEventArgs(int rowNumber, string columnName)
        {
            RowNumber = rowNumber; ColumnName = columnName;
        }
        public int RowNumber { get; }
        public string ColumnName { get; }
    }

    public class EditChangedEventArgs : EventArgs
    {
        public EditChangedEventArgs(int rowNumber, string columnName, string data)
        {
            RowNumber = rowNumber; ColumnName = columnName; Data = data;
        }
        public int RowNumber { get; }
        public string ColumnName { get; }
        public string Data { get; }
    }

    public delegate void BeginRetrieveEventHandler(object sender, BeginRetrieveEventArgs e);
    public delegate void EndRetrieveEventHandler(object sender, EndRetrieveEventArgs e);
    public delegate void DataWindowCreatedEventHandler(object sender, DataWindowCreatedEventArgs e);
    public delegate void RowFocusChangedEventHandler(object sender, RowFocusChangedEventArgs e);
    public delegate void RowFocusChangingEventHandler(object sender, RowFocusChangingEventArgs e);
    public delegate void ItemChangedEventHandler(object sender, ItemChangedEventArgs e);
    public delegate void ItemFocusChangedEventHandler(object sender, ItemFocusChangedEventArgs e);
    public delegate void EditChangedEventHandler(object sender, EditChangedEventArgs e);
}
