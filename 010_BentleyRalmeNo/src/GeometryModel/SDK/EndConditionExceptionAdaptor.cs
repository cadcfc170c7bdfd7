/*
 * Passes a native end condition exception adaptor pointer to the managed end condition collection
 * wrapper.
 */
namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    internal class EndConditionExceptionAdaptor : Bentley.RalmeNo.SDK.EndConditionCollectionWrapper
        {
        public unsafe EndConditionExceptionAdaptor (Bentley.Cif.SDK.EndConditionExceptionAdaptor* col) : base (col) {}
        }

    }
