// Stands in for DataWindow .NET (Sybase.DataWindow): the exceptions its DataStore, Transaction and controls throw.
using System;

namespace Sybase.DataWindow
{
    /// <summary>A database error raised while retrieving or updating.</summary>
    public class DbErrorException : Exception
    {
        public DbErrorException(string message, int sqlDbCode, string sqlErrorText, string sqlSyntax, int rowNumber, DataBuffer buffer)
            : base(message)
        {
            SqlDbCode = sqlDbCode; SqlErrorText = sqlErrorText; SqlSyntax = sqlSyntax; RowNumber = rowNumber; Buffer = buffer;
        }
        public int SqlDbCode { get; }
        public string SqlErrorText { get; }
        public string SqlSyntax { get; }
        public int RowNumber { get; }
        public DataBuffer Buffer { get; }
    }

    /// <summary>A connect, commit or rollback error of a Transaction.</summary>
    public class TransactionException : Exception
    {
        public TransactionException(string message, int sqlDbCode, string sqlErrorText) : base(message)
        {
            SqlDbCode = sqlDbCode; SqlErrorText = sqlErrorText;
        }
        public int SqlDbCode { get; }
        public string SqlErrorText { get; }
    }

    /// <summary>A method that returned a failure code.</summary>
    public class MethodFailureException : Exception
    {
        public MethodFailureException(string message, int returnCode) : base(message) { ReturnCode = returnCode; }
        public int ReturnCode { get; }
    }

    /// <summary>The DataWindowObject could not be found in the LibraryList.</summary>
    public class DataWindowLoadFailedException : Exception
    {
        public DataWindowLoadFailedException(string dataWindowObject)
            : base("The DataWindow object '" + dataWindowObject + "' could not be loaded from the library list.")
        {
            DataWindowObject = dataWindowObject;
        }
        public string DataWindowObject { get; }
    }

    public class DataWindowServerLoadFailedException : Exception
    {
        public DataWindowServerLoadFailedException(string message) : base(message) { }
    }

    public class DataWindowNotCreatedException : Exception
    {
        public DataWindowNotCreatedException() : base("The DataWindow object has not been created.") { }
    }

    public class InvalidRowNumberException : ArgumentOutOfRangeException
    {
        public InvalidRowNumberException(int row) : base("row", row, "Invalid row number: " + row) { RowNumber = row; }
        public int RowNumber { get; }
    }

    public class InvalidColumnException : ArgumentOutOfRangeException
    {
        public InvalidColumnException(string column) : base("column", column, "Invalid column: " + column)
        {
            ColumnName = column;
            if (column != null && column.StartsWith("#") && int.TryParse(column.Substring(1), out int number)) ColumnNumber = number;
        }
        public string ColumnName { get; }
        public int ColumnNumber { get; }
    }

    public class InvalidExpressionException : ArgumentException
    {
        public InvalidExpressionException(string message, string expression) : base(message, "expression") { Expression = expression; }
        public string Expression { get; }
    }

    public class ChildNotFoundException : ArgumentException
    {
        public ChildNotFoundException(string name) : base("Child DataWindow not found: " + name, "name") { ChildName = name; }
        public string ChildName { get; }
    }
}
