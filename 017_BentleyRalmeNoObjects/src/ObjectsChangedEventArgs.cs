/*
 * Carries a batch of object changes to event handlers, together with the transaction type and the
 * object space the changes came from. Changes turns each stored ObjectChangeInfo into a
 * ChangeInfoProxy bound to that object space.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.Contracts;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Engine;
using Bentley.Collections;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.Logging;

namespace Bentley.RalmeNo.Objects
{
    public class ObjectsChangedEventArgs : EventArgs
    {
        private IEnumerable<ObjectChangeInfo> m_set;
        private TransactionType m_transactionType;
        private ObjectSpace m_objectSpace;

        public IEnumerable<ObjectChangeEventArgs.ChangeInfoProxy> Changes
        {
            get
            {
                // Proxies are created during iteration, so enumerating Changes twice walks m_set
                // twice and yields new proxy objects each time.
                foreach ( ObjectChangeInfo change in m_set )
                    yield return new ObjectChangeEventArgs.ChangeInfoProxy (m_objectSpace, change);
            }
        }

        public TransactionType TransactionType
        {
            get { return m_transactionType; }
        }

        internal ObjectsChangedEventArgs(ObjectSpace objectSpace, IEnumerable<ObjectChangeInfo> set, TransactionType transactionType)
        {
            m_transactionType = transactionType;
            m_set = set;
            m_objectSpace = objectSpace;
        }
    }
}
