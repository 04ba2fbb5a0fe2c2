// Stand-in for the application server's connection caches (com.sybase.jdbc.net): a data source name is an ODBC DSN
// opened in this process and handed to the client by id.
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Odbc;

namespace com.sybase.jdbc.net
{
    public class ConnectionWrapper
    {
        internal ConnectionWrapper(IDbConnection connection) { Connection = connection; }
        public IDbConnection Connection { get; }
    }

    public class ConnectionManagerImpl
    {
        private static readonly Dictionary<long, ConnectionWrapper> _connections = new Dictionary<long, ConnectionWrapper>();
        private static long _nextId;

        internal static long Open(string dataSourceName)
        {
            var connection = new OdbcConnection("DSN=" + dataSourceName);
            connection.Open();
            lock (_connections)
            {
                _connections[++_nextId] = new ConnectionWrapper(connection);
                return _nextId;
            }
        }

        public static ConnectionWrapper getConnection(long id)
        {
            lock (_connections)
            {
                if (!_connections.TryGetValue(id, out var wrapper)) throw new ArgumentException("No connection " + id);
                return wrapper;
            }
        }
    }
}
