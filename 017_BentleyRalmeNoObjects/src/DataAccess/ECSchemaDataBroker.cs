/*
 * Abstract source of schema names; internal callers reach the protected GetSchemaNames through
 * GetSchemaNamesInternal.
 */
namespace Bentley.RalmeNo.Objects.DataAccess
{
    public abstract class ECSchemaDataBroker
    {
        protected abstract string[] GetSchemaNames();
        internal string[] GetSchemaNamesInternal()
        {
            return GetSchemaNames();
        }
    }
}
