/*
 * Checks a triangulated DTM for two kinds of feature problems and records each as a status through
 * a source's error adapter. The problems are closed-type features left open, and voids that cross
 * islands. CheckDTM must run first. It resets the shared static caches and adapter, clears earlier
 * statuses, and then has the DTM call TinErrorsHandler once per reported feature. The handler
 * fills the void and island caches, which CheckVoidAndIslandIntersects then compares pair by pair.
 * Because all of this state is static, each CheckDTM call replaces what the previous call left
 * behind.
 */
using System;
using System.Collections.Generic;

using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

using Bentley.GeometryNET;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel
{
    internal static class DTMEntityErrorFactory
    {
        /// <summary>
        /// Void-type and island line strings gathered by TinErrorsHandler during one browse, kept
        /// only for the intersection pass that follows it.
        /// </summary>
        private static List<LineString3d> s_voidCache;
        private static List<LineString3d> s_islandCache;
        /// <summary>
        /// Adapter of the IDTMSource passed to CheckDTM; every status added by this class goes
        /// through it, not through the adapters that were cleared.
        /// </summary>
        private static DTMEntityErrorAdapter s_adapter;
        /// <summary>
        /// Object name attached to every status; it is the target entity's name, or a fixed label
        /// when no target entity is given.
        /// </summary>
        private static String               s_dtmName;

        public static void CheckDTM(DTM dtm, DTMEntity targetDTMEntity, object sourceOrRule, GeometricSpace geoSpace, IObjectTracker objectSpace)
        {
            if (dtm == null)
                return;
            IDTMSource source;
            source = sourceOrRule as IDTMSource;
            // A rule or any other object that is not an IDTMSource ends the check, since there is
            // no adapter to report through.
            if (source == null)
                return;
            s_voidCache = new List<LineString3d>();
            s_islandCache = new List<LineString3d>();
            s_adapter = source.GetDTMEntityErrorAdapter();
            if (targetDTMEntity != null)
            {
                // Removes the listed tags from every source of the target so a rerun does not pile
                // fresh statuses on top of stale ones. The tags this class adds are 100, 200, 500
                // and 700.
                foreach (IDTMSource dtmSource in targetDTMEntity.GetAllDTMEntitySources(objectSpace))
                {
                    DTMEntityErrorAdapter errorAdapter = dtmSource.GetDTMEntityErrorAdapter();
                    // clear previous tin errors
                    errorAdapter.RemoveObjectStatus(200, objectSpace);
                    errorAdapter.RemoveObjectStatus(100, objectSpace);
                    errorAdapter.RemoveObjectStatus(300, objectSpace);
                    errorAdapter.RemoveObjectStatus(500, objectSpace);
                    errorAdapter.RemoveObjectStatus(700, objectSpace);
                    errorAdapter.RemoveObjectStatus(1400, objectSpace);
                }
            }

            if (targetDTMEntity != null)
                s_dtmName = targetDTMEntity.Name;
            else
                s_dtmName = "Terrain Element";

            // Passes geoSpace through as the callback argument; TinErrorsHandler casts it back,
            // and a null space there means no open-feature statuses are added.
            dtm.BrowseFeaturesWithTinErrors(TinErrorsHandler, geoSpace);

            // check to see if voids and islands intersect - they should not
            CheckVoidAndIslandIntersects(geoSpace);
        }

        /// <summary>
        /// Handler called once per feature; it always returns true.
        /// </summary>
        private static bool TinErrorsHandler(DTMFeatureInfo featureInfo, object oArg)
        {
            DPoint3d[] points = featureInfo.Points;
            GeometricSpace geometricSpace = oArg as GeometricSpace;

            DTMFeatureType featureType = featureInfo.DtmFeatureType;

            // Reads the first point with no length check, so the caller must supply at least one
            // point per feature. That point is where the status marker is placed.
            DPoint3d errorGeomSpriteLocation = new DPoint3d(points[0].X, points[0].Y, points[0].Z);

            // save off the voids and islands for intersection checks
            LineString3d singleVoidOrIslandElement = null;
            // All three void kinds go into one cache and islands into the other; other feature
            // types are not cached.
            switch (featureType)
            {
                case DTMFeatureType.Void:
                case DTMFeatureType.DrapeVoid:
                case DTMFeatureType.BreakVoid:
                    {
                        singleVoidOrIslandElement = new LineString3d(points);
                        s_voidCache.Add(singleVoidOrIslandElement);
                        break;
                    }
                case DTMFeatureType.Island:
                    {
                        singleVoidOrIslandElement = new LineString3d(points);
                        s_islandCache.Add(singleVoidOrIslandElement);
                        break;
                    }
                default:
                    {

                        break;
                    }
            }
            // see if the feature actually needs to be closed - if so, then if it is not, you've found an error
            if (IsClosedFeatureRequired(featureType) && !IsElementClosed(points))
            {
                // Hulls and drape hulls also have to be closed, but only void kinds and Hole add a
                // status here, so an open hull is passed over without one.
                switch (featureType)
                {
                    case DTMFeatureType.Void:
                    case DTMFeatureType.DrapeVoid:
                    case DTMFeatureType.BreakVoid:
                        {
                            // void
                            if (geometricSpace != null)
                                s_adapter.AddGeometricObjectStatus("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Error,
                                        100,
                                        s_dtmName,
                                        StringLocalizer.Instance.GetLocalizedString("OpenVoidDetected"),
                                        StringLocalizer.Instance.GetLocalizedString("OpenVoidDetectedDescription"),
                                        errorGeomSpriteLocation,
                                        geometricSpace).IsClearable = true;
                            break;
                        }
                    default:
                        {
                            // hole
                            if (featureType == DTMFeatureType.Hole)
                            {
                                if (geometricSpace != null)
                                    s_adapter.AddGeometricObjectStatus("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Error,
                                            200,
                                            s_dtmName,
                                            StringLocalizer.Instance.GetLocalizedString("OpenHoleDetected"),
                                            StringLocalizer.Instance.GetLocalizedString("OpenHoleDetectedDescription"),
                                            errorGeomSpriteLocation,
                                            geometricSpace).IsClearable = true;
                            }
                            break;
                        }
                }
            }
            return true;
        }

        private static void CheckVoidAndIslandIntersects(GeometricSpace geometricSpace)
        {
            foreach (LineString3d lineString3dCollection1 in s_voidCache)
            {
                foreach (LineString3d lineString3dCollection2 in s_islandCache)
                {
                    LinearIntersectionCollection intersectionCollection =
                        lineString3dCollection1.Intersect(lineString3dCollection2);
                    if (intersectionCollection != null && intersectionCollection.Count > 0)
                    {
                        foreach (LinearIntersection int3d in intersectionCollection)
                        {
                            DPoint3d errorGeomSpriteLocation = int3d.PointOn1.Coordinates;

                            // With a geometric space the warning uses tag 700 and sits at the
                            // crossing point on the void. Without one it uses tag 500 and has no
                            // location.
                            if (geometricSpace != null)
                                s_adapter.AddGeometricObjectStatus("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Warning,
                                        700,
                                        s_dtmName,
                                        StringLocalizer.Instance.GetLocalizedString("VoidIslandIntersect"),
                                        StringLocalizer.Instance.GetLocalizedString("VoidIslandIntersectDescription"),
                                        errorGeomSpriteLocation,
                                        geometricSpace);
                            else
                                s_adapter.AddObjectStatus("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Warning,
                                        500,
                                        s_dtmName,
                                        StringLocalizer.Instance.GetLocalizedString("VoidIslandIntersect"),
                                        StringLocalizer.Instance.GetLocalizedString("VoidIslandIntersectDescription"));

                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns false for null or for fewer than two points. Only X and Y are compared, within
        /// 0.0001. For example, first (0,0,5) and last (0.00005,0,9) count as closed even though
        /// their Z values differ.
        /// </summary>
        public static bool IsElementClosed(DPoint3d[] points)
        {
            if (points != null && points.Length > 1 &&
                points[0].IsWithinToleranceXY(points[points.Length - 1], 0.0001))
                return true;
            return false;
        }

        /// <summary>
        /// Six feature types must be closed: Hull, Void, Hole, DrapeHull, DrapeVoid and BreakVoid.
        /// Island is not among them, so an open island is cached but not reported.
        /// </summary>
        public static bool IsClosedFeatureRequired(DTMFeatureType dtmFeatureType)
        {
            if (dtmFeatureType == DTMFeatureType.Hull ||
                dtmFeatureType == DTMFeatureType.Void ||
                dtmFeatureType == DTMFeatureType.Hole ||
                dtmFeatureType == DTMFeatureType.DrapeHull ||
                dtmFeatureType == DTMFeatureType.DrapeVoid ||
                dtmFeatureType == DTMFeatureType.BreakVoid)
                return true;
            return false;
        }
    }
}
