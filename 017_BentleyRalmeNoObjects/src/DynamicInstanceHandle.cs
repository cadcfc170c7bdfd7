/*
 * Abstract base for handles identified by a QualifiedInstanceId, which derived types set through
 * the protected setter. DomainObject and ObjectSpace are read through that id on every access, so
 * they follow it.
 */
using Bentley.RalmeNo.Objects.DataAccess;

namespace Bentley.RalmeNo.Objects
{
    public abstract class DynamicInstanceHandle
    {
        public QualifiedInstanceId QualifiedInstanceId
            {
            get;
            protected set;
            }

        public object DomainObject
            {
            get
                {
                return QualifiedInstanceId.GetLWInstance().InstanceData;
                }
            }

        public IObjectSpace ObjectSpace
            {
            get
                {
                return QualifiedInstanceId.ObjectSpace;
                }
            }

        protected DynamicInstanceHandle()
            {
            }
    }
}
