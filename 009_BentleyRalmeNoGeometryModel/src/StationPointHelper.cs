/*
 * Records a station on linear geometry together with the sub-component it falls in and a 0-to-1
 * parameter within that sub-component. Stations are later rebuilt from that parameter, so a point
 * keeps its relative place when lengths change. SetStation computes the index and parameter;
 * Update walks a container's station points and recomputes each station.
 */
using System;

using Bentley.Exceptions;

using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
    {
    internal class StationPointHelper
        {
        public static void SetStation (IStationPoint sp, Double station, LinearElement geometry)
            {
            // Index -1 is set first, so any early return leaves the point marked as unplaced and
            // Update skips it.
            sp.Station = station;
            sp.SubComponentIndex = -1;
            sp.SubComponentParameter = 0.0;

            if (geometry == null)
                return;

            LinearPoint p = geometry.GetPointAtDistanceOffset (sp.Station, 0.0);

            if (p == null)
                return;

            LinearComplex complex = geometry as LinearComplex;

            if (complex != null)
                {
                LinearElement lm = complex.GetSubLinearElementAtIndex (p.SubComponentIndex);

                if (lm == null || lm.Length <= 0.0)
                    return;

                LinearPoint lp = lm.ProjectPointOnPerpendicular (p.Coordinates, ComparisonHelpers.POINT_TOLERANCE);

                if (lp == null)
                    return;

                // Example: a station lying 50 into a 100-long sub-component gets parameter 0.5.
                sp.SubComponentIndex = p.SubComponentIndex;
                sp.SubComponentParameter = lp.DistanceAlong / lm.Length;
                }
            else
                {
                if (geometry.Length <= 0.0)
                    return;

                // A plain element counts as sub-component 0 with a share of its whole length:
                // station 30 on length 120 gives 0.25.
                sp.SubComponentIndex = 0;
                sp.SubComponentParameter = p.DistanceAlong / geometry.Length;
                }
            }

        internal static void Update (IStationPoints container, LinearElement geometry)
            {
            if (geometry == null)
                return;

            LinearComplex complex = geometry as LinearComplex;
            if (complex != null)
                {
                // The sub-elements are fetched once and shared by every point.
                LinearElement[] elements = complex.GetSubLinearElements ();
                foreach (IStationPoint sp in container.StationPoints)
                    {
                    Update (sp, geometry, elements);
                    }
                }
            else
                {
                foreach (IStationPoint sp in container.StationPoints)
                    {
                    Update (sp, geometry, null);
                    }
                }
            }

        private static void Update (IStationPoint sp, LinearElement geometry, LinearElement[] elements)
            {
            if (geometry == null ||
                sp.SubComponentIndex == -1)
                return;

            if (elements != null &&
                elements.Length != 0)
                {
                UpdateFromSubComponent (sp, geometry, elements);
                return;
                }

            // Plain geometry: a point stored as 0.25 gets station 50 after the length grows to
            // 200.
            sp.Station = sp.SubComponentParameter * geometry.Length;
            }

        /// <summary>
        /// Adds the lengths of the preceding sub-elements to the parameter's share of the target
        /// one: lengths 120 and 80, index 1 and parameter 0.5 give 120 + 40 = 160. An index past
        /// the last sub-element leaves the station unchanged and returns false.
        /// </summary>
        private static bool UpdateFromSubComponent (IStationPoint sp, LinearElement geometry, LinearElement[] elements)
            {
            if (elements != null &&
                elements.Length != 0)
                {
                double distanceAlong = 0.0;
                int comp = 0;
                foreach (LinearElement e in elements)
                    {
                    if (comp == sp.SubComponentIndex)
                        {
                        sp.Station = distanceAlong + sp.SubComponentParameter * e.Length;
                        return true;
                        }
                    else if (comp >= sp.SubComponentIndex)
                        {
                        break;
                        }

                    distanceAlong += e.Length;
                    comp++;
                    }
                }

            return false;
            }
        }
    }
