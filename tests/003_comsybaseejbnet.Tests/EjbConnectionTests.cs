/*
 * The static constructor binds three cart homes in the pool's name service. The tests then create
 * instances and look up homes through EjbConnection with short names, call through the stubs, and
 * check that component errors, user transactions, and caller identity and logging reach the
 * caller. The name bindings are shared by every test. CartComponent.Last is static, so the
 * transaction test reads it directly after its own create.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Security.Principal;
using System.Threading;
using System.Transactions;
using Xunit;

namespace com.sybase.ejb.net.Tests
{
    public class EjbConnectionTests
    {
        /// <summary>
        /// A static constructor runs once before the class is first used, so all tests share these
        /// bindings. The first two are the names the container/component lookups resolve to, for
        /// example "SHOP/Cart" reaches ejb.components.shop.CartRemoteHome; PlainCartHome is looked
        /// up unchanged.
        /// </summary>
        static EjbConnectionTests()
        {
            var names = EjbProvider.GetInstance().GetConnectionPool().getNameService();
            names.bind("ejb.components.shop.CartRemoteHome", new CartHomeComponent());
            names.bind("ejb.components.a.b/CRemoteHome", new CartHomeComponent());
            names.bind("PlainCartHome", new CartHomeComponent());
        }

        [Fact]
        public void CreateInstance_CallsTheComponent_EachInstanceItsOwn()
        {
            var conn = EjbConnection.GetInstance();
            var cart = (ICart)conn.CreateInstance(typeof(ICart), "Shop/Cart");
            // addItem returns the item count, 1 then 2 on the same cart, while a newly created
            // cart starts again at 1.
            Assert.Equal(1, cart.addItem("a"));
            Assert.Equal(2, cart.addItem("b"));
            Assert.Equal(1, ((ICart)conn.CreateInstance(typeof(ICart), "Shop/Cart")).addItem("c"));
        }

        [Fact]
        public void LookupHome_MapsContainerSlashComponent_ElsePassesTheNameOn()
        {
            var conn = EjbConnection.GetInstance();
            // An upper-case container name still resolves, which shows the container part is
            // matched regardless of case.
            Assert.Equal(1, ((ICartHome)conn.LookupHome(typeof(ICartHome), "SHOP/Cart")).create().addItem("x"));
            // "A/b/C" reaches the binding "a.b/CRemoteHome": the container "A/b" becomes "a.b" and
            // the component "C" gets the RemoteHome suffix.
            Assert.Equal(1, ((ICartHome)conn.LookupHome(typeof(ICartHome), "A/b/C")).create().addItem("x"));
            Assert.Equal(1, ((ICartHome)ContextUtil.LookupHome(typeof(ICartHome), "PlainCartHome")).create().addItem("x"));
            // A trailing slash gives a name that nothing is bound under, so the lookup throws
            // KeyNotFoundException.
            Assert.Throws<KeyNotFoundException>(() => conn.LookupHome(typeof(ICartHome), "shop/Cart/"));
        }

        [Fact]
        public void Errors_ComeBackToTheCaller()
        {
            var conn = EjbConnection.GetInstance();
            // A component's exception is rethrown by the stub; an interface without a Home type cannot be created.
            Assert.Throws<ArgumentException>(() => ((ICart)conn.CreateInstance(typeof(ICart), "Shop/Cart")).addItem(""));
            // ThrowsAny is used because the test fixes no exception type for an interface without
            // a home.
            Assert.ThrowsAny<Exception>(() => conn.CreateInstance(typeof(INoHome), "Shop/Cart"));
        }

        [Fact]
        public void UserTransaction_CommitKeeps_RollbackUndoes_RollbackOnlyAborts()
        {
            var conn = EjbConnection.GetInstance();
            var cart = (ICart)conn.CreateInstance(typeof(ICart), "Shop/Cart");
            // This reads the server-side list of the cart created on the line above.
            var items = CartComponent.Last.Items;
            var tx = conn.GetUserTransaction();
            // As this test asserts them, the status is 6 with no transaction, 0 while one is
            // active, and 1 once it is marked rollback-only.
            Assert.Equal(6, tx.getStatus());

            tx.begin();
            Assert.Equal(0, tx.getStatus());
            cart.addItem("kept");
            tx.commit();
            Assert.Equal(6, tx.getStatus());

            tx.begin();
            cart.addItem("undone");
            // The rollback runs the component's enlisted undo, so "undone" leaves Items.
            tx.rollback();

            tx.begin();
            cart.addItem("aborted");
            tx.setRollbackOnly();
            Assert.Equal(1, tx.getStatus());
            // Committing a rollback-only transaction aborts it, and the undo takes "aborted" out,
            // which leaves only "kept".
            Assert.Throws<TransactionAbortedException>(() => tx.commit());

            Assert.Equal(new[] { "kept" }, items);
            // After the abort no transaction is active, so another commit throws
            // InvalidOperationException.
            Assert.Throws<InvalidOperationException>(() => tx.commit());
        }

        [Fact]
        public void ContextUtil_ReachesTheServerContext()
        {
            var log = new System.IO.StringWriter();
            var listener = new TextWriterTraceListener(log);
            // LogWarning output goes through Trace, so a listener writing to a StringWriter
            // captures it. The finally block removes the listener and restores the principal so
            // that later tests are unaffected.
            Trace.Listeners.Add(listener);
            var principal = Thread.CurrentPrincipal;
            // The caller's name and roles are read from Thread.CurrentPrincipal.
            Thread.CurrentPrincipal = new GenericPrincipal(new GenericIdentity("alice"), new[] { "sales" });
            try
            {
                ContextUtil.LogWarning("disk low");
                Trace.Flush();
                Assert.Contains("Warning: disk low", log.ToString());
                Assert.Equal("alice", ContextUtil.GetCallerPrincipal());
                Assert.True(ContextUtil.IsCallerInRole("sales"));
                Assert.False(ContextUtil.IsCallerInRole("admin"));

                var tx = EjbConnection.GetInstance().GetUserTransaction();
                tx.begin();
                Assert.False(ContextUtil.GetRollbackOnly());
                // SetRollbackOnly marks the user transaction begun above, so its commit aborts.
                ContextUtil.SetRollbackOnly();
                Assert.True(ContextUtil.GetRollbackOnly());
                Assert.Throws<TransactionAbortedException>(() => tx.commit());
            }
            finally
            {
                Thread.CurrentPrincipal = principal;
                Trace.Listeners.Remove(listener);
            }
        }
    }
}
