/*
 * Holds both halves of a test cart component. The client-side stubs marshal each call over a
 * connection from ObjectRef: they write the arguments, invoke by method name with the object's
 * request key, rethrow any server exception, read the result, and close the connection. The
 * server-side CartComponent records itself in Last when constructed, so tests can reach the
 * instance's Items. It also enlists an undo in any ambient transaction, so a rollback takes the
 * added item out again.
 */
using System;
using System.Collections.Generic;
using System.Transactions;
using com.sybase.iiop.net;

namespace com.sybase.ejb.net.Tests
{
    // A component as a client sees it: its interface, its home, and their client stubs (Name + "_Stub").
    public interface ICart { long addItem(string item); }
    public interface ICartHome { ICart create(); }
    /// <summary>
    /// No home type exists for this interface, and the tests use it to expect creation to fail.
    /// </summary>
    public interface INoHome { }

    public class ICart_Stub : ObjectRef, ICart
    {
        public long addItem(string item)
        {
            // Each call opens its own connection, and the finally block closes it even when the
            // server threw.
            var conn = _connect();
            try
            {
                conn.getOutputStream().writeString(item);
                conn.invoke(this, "addItem", _getRequestKey(), 0);
                // A non-null exception type means the component threw. The stub rethrows that
                // exception instead of reading a result.
                if (conn.getExceptionType() != null) throw conn.getSystemException();
                return conn.getInputStream().readLong();
            }
            finally { conn.close(); }
        }
    }

    public class ICartHome_Stub : ObjectRef, ICartHome
    {
        public ICart create()
        {
            var conn = _connect();
            try
            {
                conn.invoke(this, "create", _getRequestKey(), 0);
                if (conn.getExceptionType() != null) throw conn.getSystemException();
                // The reference that comes back is read into a new ICart_Stub, so the caller
                // receives a client proxy.
                return (ICart)conn.getInputStream().readObjectRef(new ICart_Stub());
            }
            finally { conn.close(); }
        }
    }

    // The component deployed on the server: items added in a transaction go again when it rolls back.
    public class CartHomeComponent
    {
        public CartComponent create() => new CartComponent();
    }

    public class CartComponent
    {
        public readonly List<string> Items = new List<string>();
        /// <summary>
        /// Last is static and each new component overwrites it, so it has to be read right after
        /// the matching create.
        /// </summary>
        public static CartComponent Last;

        public CartComponent() { Last = this; }

        public long addItem(string item)
        {
            // A null or empty item throws ArgumentException, and the tests expect it to reach the
            // client through the stub.
            if (string.IsNullOrEmpty(item)) throw new ArgumentException("item");
            Items.Add(item);
            // Outside a transaction nothing is enlisted and the item stays. Inside one, a rollback
            // runs Remove, which takes out the first equal item.
            Transaction.Current?.EnlistVolatile(new Undo(() => Items.Remove(item)), EnlistmentOptions.None);
            // Returns the count after the add, for example 2 after a second item on the same cart.
            return Items.Count;
        }

        private sealed class Undo : IEnlistmentNotification
        {
            private readonly Action _undo;
            public Undo(Action undo) { _undo = undo; }
            /// <summary>
            /// Prepare always votes prepared, and Commit and InDoubt only complete. Rollback alone
            /// runs the undo.
            /// </summary>
            public void Prepare(PreparingEnlistment e) => e.Prepared();
            public void Commit(Enlistment e) => e.Done();
            public void Rollback(Enlistment e) { _undo(); e.Done(); }
            public void InDoubt(Enlistment e) => e.Done();
        }
    }
}
