/*
 * Operation passed to IObjectAgenda.ModifyAgenda; it acts on an object key and states whether a
 * copy is wanted.
 */
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.CadSystem
{
    public interface IModifyObject
    {
        void DoOperationForModify( ObjectKey key );
        bool WantMakeCopy { get; }
    }
}
