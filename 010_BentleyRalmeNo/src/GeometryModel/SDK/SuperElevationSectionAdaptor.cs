/*
 * Passes a native superelevation section adaptor pointer to the managed superelevation section
 * collection wrapper, which steps through it.
 */
namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    internal class SuperElevationSectionAdaptor : Bentley.RalmeNo.SDK.SuperElevationSectionCollectionWrapper
        {
        public unsafe SuperElevationSectionAdaptor (Bentley.Cif.SDK.SuperElevationSectionAdaptor* col) : base (col) {}
        }

    }
