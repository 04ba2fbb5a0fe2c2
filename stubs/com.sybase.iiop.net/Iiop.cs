// Stand-in for the application server's IIOP client runtime (com.sybase.iiop.net): instead of talking IIOP to a
// server, a provider's connections dispatch requests to components registered in this process (see Server).
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Threading;

namespace com.sybase.iiop.net
{
    /// <summary>The in-process server: object keys to component instances, bound names to object keys.</summary>
    internal static class Server
    {
        internal static readonly Dictionary<string, object> Objects = new Dictionary<string, object>();
        internal static readonly Dictionary<string, string> Names = new Dictionary<string, string>();
        private static long _nextKey;

        static Server()
        {
            // The server's own component, which ContextUtil uses.
            Bind("ejb.components.net_util.ContextRemoteHome", new com.sybase.net.server.ejb.util.ContextHomeComponent());
        }

        internal static string Register(object component)
        {
            lock (Objects)
            {
                var key = "obj" + Interlocked.Increment(ref _nextKey);
                Objects[key] = component;
                return key;
            }
        }

        internal static void Bind(string name, object component)
        {
            var key = Register(component);
            lock (Objects) Names[name] = key;
        }
    }

    public class GenericProvider
    {
        protected string _providerName;
        private ConnectionPool _pool;

        public void init(string name, Type providerType)
        {
            _providerName = name;
            _pool = new ConnectionPool(new com.sybase.djc.rmi.iiop.NameService());
        }

        public ConnectionPool GetConnectionPool() => _pool;
    }

    public class ConnectionPool
    {
        private readonly com.sybase.djc.rmi.iiop.NameService _nameService;
        internal ConnectionPool(com.sybase.djc.rmi.iiop.NameService nameService) { _nameService = nameService; }
        public com.sybase.djc.rmi.iiop.NameService getNameService() => _nameService;
    }

    /// <summary>A remote reference: the object key of a component on the server. Client stubs derive from it.</summary>
    public class ObjectRef
    {
        internal string ObjectKey;
        private static long _nextRequest;

        public void _init(ObjectRef other) { ObjectKey = other.ObjectKey; }

        protected Connection _connect()
        {
            if (ObjectKey == null) throw new InvalidOperationException("Object reference is not initialised");
            return new Connection();
        }

        protected object _getRequestKey() => Interlocked.Increment(ref _nextRequest);

        /// <summary>The in-process server is the one endpoint, so there is no other one to fall back to.</summary>
        protected void _setLastGoodEndPoint(object endPoint) { }
    }

    /// <summary>Arguments written before invoke; the reply (result or exception) read after it.</summary>
    public class Connection
    {
        private readonly CdrOutputStream _output = new CdrOutputStream();
        private CdrInputStream _input;
        private Exception _exception;
        private readonly HashSet<object> _pending = new HashSet<object>();
        private bool _closed;

        public CdrOutputStream getOutputStream() => _output;
        public CdrInputStream getInputStream() => _input;
        public string getExceptionType() => _exception?.GetType().FullName;
        public Exception getSystemException() => _exception;
        public void forget(object requestKey) { _pending.Remove(requestKey); }
        public void close() { _closed = true; }

        public void invoke(ObjectRef target, string operation, object requestKey, int retryCount)
        {
            if (_closed) throw new InvalidOperationException("Connection is closed");
            _pending.Add(requestKey);
            _input = new CdrInputStream();
            _exception = null;
            object component;
            lock (Server.Objects)
            {
                if (!Server.Objects.TryGetValue(target.ObjectKey, out component))
                {
                    // A CORBA server answers a request for an unknown object with the
                    // OBJECT_NOT_EXIST system exception; this stub records an
                    // InvalidOperationException that only carries that name in its message.
                    _exception = new InvalidOperationException("OBJECT_NOT_EXIST: " + target.ObjectKey);
                    return;
                }
            }
            // Attribute reads go out as "_get_<name>": the component answers with get<Name>() or property <name>.
            var name = operation;
            if (name.StartsWith("_get_")) name = "get" + char.ToUpperInvariant(name[5]) + name.Substring(6);
            var method = component.GetType().GetMethod(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
            if (method == null && operation.StartsWith("_get_"))
                method = component.GetType().GetProperty(operation.Substring(5), BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase)?.GetGetMethod();
            try
            {
                if (method == null)
                {
                    // CORBA reports an unknown operation as the BAD_OPERATION system exception;
                    // this stub records a MissingMethodException instead, except for remove, which
                    // succeeds even without a matching method.
                    if (operation != "remove") throw new MissingMethodException(component.GetType().FullName, operation);
                }
                else
                {
                    var parameters = method.GetParameters();
                    var args = new object[parameters.Length];
                    for (var i = 0; i < args.Length; i++)
                    {
                        var value = _output.Take();
                        args[i] = value == null || parameters[i].ParameterType.IsInstanceOfType(value) ? value : Convert.ChangeType(value, parameters[i].ParameterType);
                    }
                    var result = method.Invoke(component, args);
                    if (method.ReturnType != typeof(void)) _input.Put(result);
                }
                // remove ends the component's life on the server.
                if (operation == "remove") lock (Server.Objects) Server.Objects.Remove(target.ObjectKey);
            }
            catch (TargetInvocationException e)
            {
                _exception = e.InnerException;
            }
            catch (Exception e)
            {
                _exception = e;
            }
        }
    }

    public class CdrOutputStream
    {
        /// <summary>
        /// Values are queued as .NET objects rather than encoded; CDR is CORBA's binary encoding,
        /// so the real stream writes bytes, and a reader there must match each written type
        /// exactly.
        /// </summary>
        private readonly Queue<object> _values = new Queue<object>();
        public void writeString(string value) { _values.Enqueue(value); }
        public void writeObjectRef(object value) { _values.Enqueue(value); }

        internal object Take()
        {
            if (_values.Count == 0) throw new InvalidOperationException("MARSHAL: too few arguments");
            return _values.Dequeue();
        }
    }

    public class CdrInputStream
    {
        private readonly Queue<object> _values = new Queue<object>();

        /// <summary>Values go in as they are; a component returned by value travels as a reference to it.</summary>
        internal void Put(object value)
        {
            if (value != null && !(value is string) && !value.GetType().IsPrimitive && !(value is ObjectRef))
                value = new ObjectRef { ObjectKey = Server.Register(value) };
            _values.Enqueue(value);
        }

        private object Next()
        {
            if (_values.Count == 0) throw new InvalidOperationException("MARSHAL: no more values in the reply");
            return _values.Dequeue();
        }

        public bool readBoolean() => (bool)Next();
        public long readLong() => Convert.ToInt64(Next());
        public string readString() => (string)Next();

        public object readObjectRef(ObjectRef stub)
        {
            var value = (ObjectRef)Next();
            if (value == null) return null;
            stub._init(value);
            return stub;
        }
    }

    public class RetryInvokeException : Exception
    {
        private readonly Exception _cause;
        public RetryInvokeException(Exception cause) : base(cause?.Message, cause) { _cause = cause; }
        public Exception getCause() => _cause;
    }
}
