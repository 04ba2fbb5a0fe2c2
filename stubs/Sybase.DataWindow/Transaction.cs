// Stands in for DataWindow .NET (Sybase.DataWindow.Transaction): a database connection for DataStores,
// opened over ODBC (System.Data.Odbc) from DbParameter, with manual commit like the original (AutoCommit off).
// An OLE DB transaction (Dbms OleDb) reaches, through ODBC, the data source its connect string's Data Source names.
using System;
using System.Data;
using System.Data.Odbc;

namespace Sybase.DataWindow
{
    public class Transaction : IDisposable
    {
        private OdbcConnection _connection;
        private OdbcTransaction _transaction;

        /// <summary>The connect string, plain ODBC or wrapped as ConnectString='...'.</summary>
        public string DbParameter { get; set; } = "";

        public DbmsType Dbms { get; set; } = DbmsType.Odbc;

        /// <summary>When true every statement commits on its own.</summary>
        public bool AutoCommit { get; set; }

        public bool IsConnected => _connection != null && _connection.State == ConnectionState.Open;

        public void Connect()
        {
            if (IsConnected) throw new InvalidOperationException("Transaction is already connected.");
            var connection = new OdbcConnection(Dbms == DbmsType.OleDb ? OdbcFromOleDb(DbParameter) : PlainConnectString(DbParameter));
            try
            {
                connection.Open();
            }
            catch (OdbcException ex)
            {
                connection.Dispose();
                throw new TransactionException(ex.Message, NativeCode(ex), ex.Message);
            }
            _connection = connection;
        }

        public void Disconnect()
        {
            if (_connection == null) throw new InvalidOperationException("Transaction is not connected.");
            try { _transaction?.Rollback(); } catch (Exception) { }
            _transaction = null;
            _connection.Dispose();
            _connection = null;
        }

        public void Commit()
        {
            if (!IsConnected) throw new TransactionException("Transaction is not connected.", -1, "Transaction is not connected.");
            if (_transaction == null) return;
            try { _transaction.Commit(); }
            catch (OdbcException ex) { throw new TransactionException(ex.Message, NativeCode(ex), ex.Message); }
            finally { _transaction = null; }
        }

        public void Rollback()
        {
            if (!IsConnected) throw new TransactionException("Rollback error.", 999, "Transaction is not connected.");
            if (_transaction == null) return;
            try { _transaction.Rollback(); }
            catch (OdbcException ex) { throw new TransactionException("Rollback error.", 999, ex.Message); }
            finally { _transaction = null; }
        }

        /// <summary>A command on this connection (SQL translated), inside the open unit of work unless AutoCommit is set.
        /// Public so the PowerBuilder stand-in's embedded SQL shares the connection and unit of work.</summary>
        public OdbcCommand CreateCommand(string sql, bool forUpdate)
        {
            if (!IsConnected) throw new TransactionException("Transaction is not connected.", -1, "Transaction is not connected.");
            var command = _connection.CreateCommand();
            command.CommandText = WeldaVan.SqlTranslation.SqlAnywhereTranslator.Translate(sql);
            if (forUpdate && !AutoCommit && _transaction == null) _transaction = _connection.BeginTransaction();
            command.Transaction = _transaction;
            return command;
        }

        /// <summary>The SQL Anywhere error code (SqlDbCode) the callers test for, from the driver's SQLSTATE.</summary>
        public static int NativeCode(OdbcException ex)
        {
            string state = ex.Errors.Count > 0 ? ex.Errors[0].SQLState ?? "" : "";
            string message = ex.Message ?? "";
            if (state.StartsWith("08") || state == "57P01" || state == "57P02" || state == "57P03") return -308; // connection gone
            if (state.StartsWith("28")) return -103;                       // invalid user or password
            switch (state)
            {
                case "23505": return -193;                                 // primary key not unique
                case "23502": return -195;                                 // column cannot be null
                case "23503": return message.IndexOf("update or delete", StringComparison.OrdinalIgnoreCase) >= 0 ? -198 : -194;
                case "42501": return -121;                                 // permission denied
                case "42P01": return -141;                                 // table not found
                case "42703": return -143;                                 // column not found
                case "42601": return -131;                                 // syntax error
                case "40P01": return -306;                                 // deadlock
                case "55P03": return -210;                                 // row locked
            }
            if (state.StartsWith("22")) return -157;                       // cannot convert
            return -300;                                                   // run time SQL error
        }

        internal static string PlainConnectString(string dbParameter)
        {
            string text = (dbParameter ?? "").Trim();
            const string prefix = "connectstring='";
            if (text.StartsWith(prefix, StringComparison.OrdinalIgnoreCase))
            {
                text = text.Substring(prefix.Length);
                int end = text.IndexOf('\'');
                if (end >= 0) text = text.Substring(0, end);
            }
            return text;
        }

        /// <summary>The ODBC connect string of an OLE DB one: its Data Source (or DataSource) names the ODBC data source.</summary>
        internal static string OdbcFromOleDb(string dbParameter)
        {
            foreach (string part in (dbParameter ?? "").Split(';'))
            {
                int equals = part.IndexOf('=');
                if (equals > 0 && part.Substring(0, equals).Replace(" ", "").Equals("DataSource", StringComparison.OrdinalIgnoreCase))
                    return "DSN=" + part.Substring(equals + 1).Trim().Trim('\'', '"');
            }
            throw new TransactionException("The OLE DB connect string names no data source.", -1, "No data source");
        }

        public void Dispose()
        {
            if (_connection != null) Disconnect();
        }
    }
}
