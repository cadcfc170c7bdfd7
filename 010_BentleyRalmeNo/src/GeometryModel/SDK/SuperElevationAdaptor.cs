/*
 * Passes a native superelevation adaptor pointer to the managed superelevation collection wrapper,
 * which steps through it.
 */
namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    internal class SuperElevationAdaptor : Bentley.RalmeNo.SDK.SuperElevationCollectionWrapper
        {
        public unsafe SuperElevationAdaptor (Bentley.Cif.SDK.SuperElevationAdaptor* col) : base (col) {}
        }

    }
