// Stand-in for the application server's built-in component net_util/Context (its home and instances), bound in the
// in-process server: server log, caller identity and roles, connection caches, the transaction's rollback-only mark.
using System.Diagnostics;
using System.Threading;

namespace com.sybase.net.server.ejb.util
{
    internal class ContextHomeComponent
    {
        public object create() => new ContextComponent();
    }

    internal class ContextComponent
    {
        public string getCallerPrincipal() => Thread.CurrentPrincipal.Identity.Name;
        public bool isCallerInRole(string role) => Thread.CurrentPrincipal.IsInRole(role);
        public long getDbConnection(string dataSourceName) => com.sybase.jdbc.net.ConnectionManagerImpl.Open(dataSourceName);
        public bool getRollbackOnly() => com.sybase.org.omg.CosTransactions.Current.RollbackOnly;
        public void setRollbackOnly() => new com.sybase.org.omg.CosTransactions.Current().rollback_only();
        public void logDebug(string message) => Trace.WriteLine(message, "Debug");
        public void logError(string message) => Trace.WriteLine(message, "Error");
        public void logFatal(string message) => Trace.WriteLine(message, "Fatal");
        public void logMessage(string message) => Trace.WriteLine(message, "Message");
        public void logWarning(string message) => Trace.WriteLine(message, "Warning");
    }
}
