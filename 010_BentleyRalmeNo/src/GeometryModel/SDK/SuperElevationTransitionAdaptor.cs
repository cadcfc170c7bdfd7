/*
 * Passes a native superelevation transition adaptor pointer to the managed superelevation
 * transition collection wrapper, which steps through it.
 */
namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    internal class SuperElevationTransitionAdaptor : Bentley.RalmeNo.SDK.SuperElevationTransitionCollectionWrapper
        {
        public unsafe SuperElevationTransitionAdaptor (Bentley.Cif.SDK.SuperElevationTransitionAdaptor* col) : base (col) {}
        }

    }
