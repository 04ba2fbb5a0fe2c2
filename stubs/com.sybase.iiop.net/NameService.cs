// Stand-in for the application server's naming service client (com.sybase.djc.rmi.iiop.NameService): names are
// bound to components of the in-process server.
using System.Collections.Generic;
using com.sybase.iiop.net;

namespace com.sybase.djc.rmi.iiop
{
    public class NameService
    {
        private readonly com.sybase.org.omg.CosTransactions.Current _current = new com.sybase.org.omg.CosTransactions.Current();

        /// <summary>Deploys a component under a name (what the server does for its installed components).</summary>
        public void bind(string name, object component) { Server.Bind(name, component); }

        public object resolve_str(string name)
        {
            if (name == "CosTransactions/Current") return _current;
            lock (Server.Objects)
            {
                if (!Server.Names.TryGetValue(name, out var key)) throw new KeyNotFoundException("NotFound: " + name);
                return new ObjectRef { ObjectKey = key };
            }
        }
    }
}
