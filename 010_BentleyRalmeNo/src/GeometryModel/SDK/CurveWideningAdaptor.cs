/*
 * Passes a native curve widening adaptor pointer to the managed curve widening collection wrapper.
 */
namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    internal class CurveWideningAdaptor : Bentley.RalmeNo.SDK.CurveWideningCollectionWrapper
        {
        public unsafe CurveWideningAdaptor (Bentley.Cif.SDK.CurveWideningAdaptor* col) : base (col) {}
        }

    }
