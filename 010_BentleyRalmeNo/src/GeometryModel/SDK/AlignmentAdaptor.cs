/*
 * Passes a native alignment adaptor pointer to the managed alignment collection wrapper.
 */
namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    internal class AlignmentAdaptor : Bentley.RalmeNo.SDK.AlignmentCollectionWrapper
        {
        public unsafe AlignmentAdaptor (Bentley.Cif.SDK.AlignmentAdaptor* col) : base (col) {}
        }

    }
