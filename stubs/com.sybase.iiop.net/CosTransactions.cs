// Stand-in for the CosTransactions client (com.sybase.org.omg.CosTransactions): the calling thread's transaction is a
// System.Transactions transaction, made ambient so that components called in this process enlist in it.
using System;
using System.Transactions;

namespace com.sybase.org.omg.CosTransactions
{
    public class Current
    {
        [ThreadStatic] private static CommittableTransaction _tx;
        [ThreadStatic] private static bool _rollbackOnly;

        /// <summary>Seconds for transactions begun afterwards; 0 is the default timeout.</summary>
        public int timeout { get; set; }

        public Status status => new Status(_tx == null ? Status.StatusNoTransaction : _rollbackOnly ? Status.StatusMarkedRollback : Status.StatusActive);

        public void begin()
        {
            if (_tx != null) throw new InvalidOperationException("SubtransactionsUnavailable");
            _tx = timeout > 0 ? new CommittableTransaction(TimeSpan.FromSeconds(timeout)) : new CommittableTransaction();
            _rollbackOnly = false;
            Transaction.Current = _tx;
        }

        /// <summary>
        /// The reportHeuristics argument is ignored in this stub; in CosTransactions a true value
        /// asks commit to report heuristic outcomes as exceptions.
        /// </summary>
        public void commit(bool reportHeuristics)
        {
            var tx = End();
            using (tx)
            {
                if (_rollbackOnly)
                {
                    tx.Rollback();
                    throw new TransactionAbortedException("TRANSACTION_ROLLEDBACK: marked rollback only");
                }
                tx.Commit();
            }
        }

        public void rollback()
        {
            using (var tx = End()) tx.Rollback();
        }

        public void rollback_only()
        {
            if (_tx == null) throw new InvalidOperationException("NoTransaction");
            _rollbackOnly = true;
        }

        internal static bool RollbackOnly => _tx != null && _rollbackOnly;

        private static CommittableTransaction End()
        {
            var tx = _tx ?? throw new InvalidOperationException("NoTransaction");
            _tx = null;
            Transaction.Current = null;
            return tx;
        }
    }

    public class CurrentHelper
    {
        public static Current narrow(object reference) => (Current)reference;
    }

    public sealed class Status
    {
        public const int StatusActive = 0, StatusMarkedRollback = 1, StatusNoTransaction = 6;
        private readonly int _value;
        internal Status(int value) { _value = value; }
        public int value() => _value;
    }
}
