using System;
using System.Collections.Generic;
using Bentley.InRoads.Sdk.CrossSection;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.SyncXS
{
    /// <summary>An element drawn in a cross section's window.</summary>
    public class XSElementData
    {
        internal Bentley.Interop.MicroStationDGN.Element Element;

        internal XSElementData(Bentley.Interop.MicroStationDGN.Element element)
        {
            Element = element;
        }
    }

    /// <summary>
    /// A cross section drawn in the model: its station, its window (lower left corner, offsets and elevations at its
    /// sides, vertical scale) and the elements drawn in it.
    /// </summary>
    public class CrossSectionData
    {
        public double InternalStation;
        public Bentley.Interop.MicroStationDGN.Point3d Origin;
        public double LeftOffset;
        public double RightOffset;
        public double BottomElevation;
        public double TopElevation;
        public double VerticalScale = 1;
        public List<XSElementData> ElementList = new List<XSElementData>();
    }

    /// <summary>The cross sections drawn in a model, found by station.</summary>
    public class CrossSections : System.Collections.CollectionBase
    {
        /// <summary>The section at that station (within SyncXSAddIn.Tolerance), or null.</summary>
        public CrossSectionData this[double station]
        {
            get
            {
                foreach (CrossSectionData section in List)
                {
                    if (Math.Abs(section.InternalStation - station) < SyncXSAddIn.Tolerance)
                        return section;
                }
                return null;
            }
        }

        /// <summary>
        /// Replaces the list with the engine's cross sections and, for each, the elements of the active model on the
        /// given levels (every level when null) lying inside its window widened by the expansions (master units).
        /// </summary>
        public void DiscoverCrossSections(List<string> levelNames, double expandHorizontally, double expandVertically)
        {
            List.Clear();
            Bentley.Interop.MicroStationDGN.Application app = Bentley.MicroStation.InteropServices.Utilities.ComApp;
            ModelReference model = app.ActiveModelReference;
            foreach (CrossSectionSet set in Bentley.InRoads.Sdk.SdkManager.CrossSections)
            {
                while (set.MoveNext())
                {
                    CrossSection section = (CrossSection)set.Current;
                    CrossSectionData data = new CrossSectionData { InternalStation = section.InternalStation };
                    double originX, originY;
                    section.GetWindow(out originX, out originY, out data.LeftOffset, out data.RightOffset,
                        out data.BottomElevation, out data.TopElevation, out data.VerticalScale);
                    data.Origin = app.Point3dFromXYZ(originX, originY, 0);
                    double lowX = originX - expandHorizontally;
                    double lowY = originY - expandVertically;
                    double highX = originX + (data.RightOffset - data.LeftOffset) + expandHorizontally;
                    double highY = originY + (data.TopElevation - data.BottomElevation) * data.VerticalScale + expandVertically;
                    ElementEnumerator elements = model.Scan();
                    while (elements.MoveNext())
                    {
                        Bentley.Interop.MicroStationDGN.Element element = (Bentley.Interop.MicroStationDGN.Element)elements.Current;
                        if (!element.IsGraphical)
                            continue;
                        if (levelNames != null && (element.Level == null || !levelNames.Contains(element.Level.Name)))
                            continue;
                        Range3d range = element.Range;
                        if (range.Low.X >= lowX && range.Low.Y >= lowY && range.High.X <= highX && range.High.Y <= highY)
                            data.ElementList.Add(new XSElementData(element));
                    }
                    List.Add(data);
                }
            }
        }
    }
}
