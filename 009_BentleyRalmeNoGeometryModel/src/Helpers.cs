using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.TerrainModelNative.ImportExport;
using Bentley.DgnPlatformNET;
using Bentley.ECObjects.Instance;
using Bentley.TerrainModelNET;
using Bentley.GeometryNET;
using BCUtil = Bentley.Cif.LinearGeometry.BCUtil;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Class to hold helper methods
    /// </summary>
    public static class Helpers
        {
        /// <summary>
        /// Holds one logger for these helpers. It is created when the nested type is first used and
        /// is shared through the read-only Log property. The category string passed to the logger
        /// manager is its only setting.
        /// </summary>
        internal class Logger
            {
            /// <summary>
            /// Gets the log.
            /// </summary>
            /// <value>
            /// The log.
            /// </value>
            public static Bentley.Logging.ILogger Log
                {
                get
                    {
                    return s_logger;
                    }
                } // Log

            #region Private_members

            /// <summary>
            /// Logger for class.
            /// </summary>
            private static readonly Bentley.Logging.ILogger s_logger =
                            Bentley.ECSystem.Logging.LoggerManager.CreateLogger ("Geometry.Model.Helper");
            #endregion
            } // end Logger class

        #region ProfilePointSorter

        /// <summary>
        /// Orders profile-space points by X alone, which in profile space is the station. Y (the
        /// elevation) plays no part, so two points at the same station compare equal.
        /// ConstructProfileGeometry uses this comparer to put strokes back in station order after
        /// closed or wrapping plans produce them out of sequence. List.Sort is not stable, so
        /// points with equal X may come out in either order.
        /// </summary>
        private struct ProfilePointComparer : IComparer<DPoint3d>
            {
            #region IComparer<DPoint3d> Members

            public int Compare (DPoint3d x, DPoint3d y)
                {
                // This is a plain three-way comparison. If either X is NaN, both tests fail and
                // the points are treated as equal.
                if (x.X < y.X)
                    return -1;
                else if (x.X > y.X)
                    return 1;
                else
                    return 0;
                } // Comparer

            #endregion
            } // ProfilePointComparer

        #endregion

        #region DEFAULTS
        /// <summary>
        /// (Sta. Dif.) X-Axis Element Extension Distance used in
        /// Obtaining the Intersection Points.
        /// </summary>
        public const double ELEMENT_EXTENSION_DISTANCE = 1e6; // meters
        /// <summary>
        /// Extension length for profile-space work. ExtendProfileParabola, the ProfileComplex
        /// branch of ExtendElement and the direction-based line intersection use these 10000 units.
        /// ELEMENT_EXTENSION_DISTANCE (1e6) serves general element extension, the stroke-step
        /// fallback and the nearest-intersection search limit.
        /// </summary>
        public const double ELEMENT_EXTENSION_DISTANCE_IN_SECTION = 10000.0; // meters

        /// <summary>
        /// Fallback values for the cached defaults. InitializeDefaults passes each current value as
        /// the default of its configuration lookup. So when a lookup falls back, the value read
        /// last stays in effect, not the literal written here.
        /// </summary>
        private static double s_defaultCurveStroking = 0.01; // meters
        private static double s_defaultLinearStroking = 10.0; // meters
        private static double s_defaultProfileStroking = 0.1; // meters
        /// <summary>
        /// No configuration variable feeds this value, so it keeps 10.0 for the whole session. Its
        /// getter still calls InitializeDefaults.
        /// </summary>
        private static double s_defaultSideSlopeCornerStroking = 10.0;
        /// <summary>
        /// Stays zero until CIVIL_DTM_LINESTRING_FILTER_TOLERANCE supplies a distance.
        /// </summary>
        private static double s_dtmLineStringFilterTolerance = 0.0;
        /// <summary>
        /// Double.MaxValue leaves the maximum gap effectively unbounded until
        /// CIVIL_DTM_LINESTRING_FILTER_MAXGAP is set.
        /// </summary>
        private static double s_dtmLineStringFilterMaxGap = Double.MaxValue;
        /// <summary>
        /// The station lock starts on. InitializeDefaults also resets it to true whenever the
        /// variable is empty or does not parse as a Boolean.
        /// </summary>
        private static bool s_defaultStationLock = true;
        /// <summary>
        /// Set only by "true" in any letter case or by the literal "1" in
        /// CIVIL_OVERRIDE_UNIT_LENGTH_STATIONING. Any other text, or no variable at all, turns it
        /// off.
        /// </summary>
        private static bool s_overrideUnitLengthStation = false;
        /// <summary>
        /// Length of one station unit, used by the two unit-length stationing adjusters.
        /// AdjustForUnitLengthStationing honours it only when it lies strictly between 0 and 100.
        /// </summary>
        private static double s_unitLengthStationingLength = 20;

        /// <summary>
        /// Cache flag shared by the cached default getters. False means InitializeDefaults must
        /// reread configuration. Monitor_VariableHasChanged sets it back to false whenever a
        /// monitored variable changes.
        /// </summary>
        private static bool s_defaultsReadFromCfg = false;

        /// <summary>
        /// Created on the first InitializeDefaults call and filled with one monitor per
        /// configuration variable. The static list keeps the monitors, and the change handlers
        /// attached to them, referenced for the lifetime of the type.
        /// </summary>
        private static List<ConfigurationVariableMonitor> monitors = null;

        /// <summary>
        /// Creates a monitor for one variable, routes its change event to
        /// Monitor_VariableHasChanged and stores it. The monitors list must already exist;
        /// InitializeDefaults creates it before the first call here.
        /// </summary>
        private static void AddVariableMonitor (string variable)
            {
            ConfigurationVariableMonitor monitor = new ConfigurationVariableMonitor (variable);
            monitor.VariableHasChanged += new ConfigurationVariableChangedDelegate (Monitor_VariableHasChanged);
            monitors.Add (monitor);
            }

        /// <summary>
        /// Rereads the configured defaults when the cache flag is clear, then sets the flag.
        /// Repeated property reads therefore cost one flag test until a monitored variable changes.
        /// </summary>
        private static void InitializeDefaults ()
            {
            if (false == s_defaultsReadFromCfg)
                {
                // Monitors are created only once. Later rereads triggered by a change reuse them,
                // so change subscriptions are not duplicated.
                if (monitors == null)
                    {
                    monitors = new List<ConfigurationVariableMonitor> ();
                    AddVariableMonitor ("CIVIL_DEFAULT_LINEAR_STROKING");
                    AddVariableMonitor ("CIVIL_DEFAULT_PROFILE_STROKING");
                    AddVariableMonitor ("CIVIL_DEFAULT_CURVE_STROKING");
                    AddVariableMonitor ("CIVIL_DTM_LINESTRING_FILTER_TOLERANCE");
                    AddVariableMonitor ("CIVIL_DTM_LINESTRING_FILTER_MAXGAP");
                    AddVariableMonitor ("CIVIL_DEFAULT_STATION_LOCK");
                    AddVariableMonitor ("CIVIL_OVERRIDE_UNIT_LENGTH_STATIONING");
                    AddVariableMonitor ("CIVIL_UNIT_LENGTH_STATIONING_LENGTH");
                    }
                // Each distance lookup receives the value it currently holds as its fallback, so
                // an absent variable leaves that default as it was.
                s_defaultLinearStroking = NamedSettings.GetDistanceConfigVariableValue ("CIVIL_DEFAULT_LINEAR_STROKING", s_defaultLinearStroking);
                s_defaultProfileStroking = NamedSettings.GetDistanceConfigVariableValue ("CIVIL_DEFAULT_PROFILE_STROKING", s_defaultProfileStroking);
                s_defaultCurveStroking = NamedSettings.GetDistanceConfigVariableValue ("CIVIL_DEFAULT_CURVE_STROKING", s_defaultCurveStroking);
                s_dtmLineStringFilterTolerance = NamedSettings.GetDistanceConfigVariableValue ("CIVIL_DTM_LINESTRING_FILTER_TOLERANCE", s_dtmLineStringFilterTolerance);
                s_dtmLineStringFilterMaxGap = NamedSettings.GetDistanceConfigVariableValue ("CIVIL_DTM_LINESTRING_FILTER_MAXGAP", s_dtmLineStringFilterMaxGap);
                Boolean out_bool;
                // Boolean.TryParse accepts "true" or "false" in any letter case, but not "1" or
                // "yes". For example, "1" fails the parse and the lock falls back to true.
                String strStationLock = NamedSettings.GetExpandedVariable("CIVIL_DEFAULT_STATION_LOCK");
                if (!String.IsNullOrEmpty(strStationLock)
                    && Boolean.TryParse(strStationLock, out out_bool))
                    {
                    s_defaultStationLock = out_bool;
                    }
                else
                    {
                    s_defaultStationLock = true;
                    }
                // Unlike the station lock, this flag also accepts "1". The "true" comparison
                // ignores case, while "1" must match exactly. A missing variable yields null,
                // which String.Compare orders before any string, so the flag becomes false.
                String strAdjustStation = NamedSettings.GetExpandedVariable("CIVIL_OVERRIDE_UNIT_LENGTH_STATIONING");
                if (0 == String.Compare(strAdjustStation, "true", true) || 0 == String.Compare (strAdjustStation, "1"))
                    s_overrideUnitLengthStation = true;
                else
                    s_overrideUnitLengthStation = false;
                // Read last. This value feeds DefaultUnitLengthStationingLength for both
                // stationing adjusters.
                s_unitLengthStationingLength = NamedSettings.GetDistanceConfigVariableValue("CIVIL_UNIT_LENGTH_STATIONING_LENGTH", s_unitLengthStationingLength);
                }
            // Set after the block so that later getters skip the reread until a monitor clears the
            // flag.
            s_defaultsReadFromCfg = true;
            }

        /// <summary>
        /// A change to any monitored variable, whatever its name, invalidates the whole cache. The
        /// reread happens lazily on the next property access, not inside this callback.
        /// </summary>
        static void Monitor_VariableHasChanged (String variableName)
            {
            s_defaultsReadFromCfg = false;
            }

        /// <summary>
        /// Gets the default DTM linestring filter tolerance.
        /// </summary>
        /// <value>
        /// The DTM linestring filter tolerance.
        /// </value>
        public static double DtmLineStringFilterTolerance
            {
            get
                {
                // Each cached getter calls InitializeDefaults first, so a configuration change is
                // seen on the next read.
                InitializeDefaults ();
                return s_dtmLineStringFilterTolerance;
                }
            } // DtmLineStringFilterTolerance

        /// <summary>
        /// Gets the default DTM linestring filter maximum gap.
        /// </summary>
        /// <value>
        /// The DTM linestring filter maximum gap.
        /// </value>
        public static double DtmLineStringFilterMaxGap
            {
            get
                {
                InitializeDefaults ();
                return s_dtmLineStringFilterMaxGap;
                }
            } // DtmLineStringFilterMaxGap

        /// <summary>
        /// Gets the default (Civil) point to point tolerance.
        /// </summary>
        /// <value>
        /// The default point to point tolerance.
        /// </value>
        public static double DefaultPointToPointTolerance
            {
            get
                {
                // Not configurable: this returns the linear geometry library's built-in tolerance
                // and does not touch the cached defaults.
                return LinearGeometry.Base.__TOL__;
                }
            } // DefaultPointToPointTolerance

        /// <summary>
        /// Gets the default curve stroking tolerance.
        /// </summary>
        /// <value>
        /// The default curve stroking tolerance in meters.
        /// </value>
        public static double DefaultCurveStroking
            {
            get
                {
                InitializeDefaults ();
                return s_defaultCurveStroking;
                }
            } // DefaultCurveStroking

        /// <summary>
        /// Gets the default linear stroking tolerance.
        /// </summary>
        /// <value>
        /// The default linear stroking tolerance in meters.
        /// </value>
        public static double DefaultLinearStroking
            {
            get
                {
                InitializeDefaults ();
                return s_defaultLinearStroking;
                }
            } // DefaultLinearStroking

        /// <summary>
        /// Gets the default profile stroking.
        /// </summary>
        /// <value>
        /// The default profile stroking.
        /// </value>
        public static double DefaultProfileStroking
            {
            get
                {
                InitializeDefaults ();
                return s_defaultProfileStroking;
                }
            } // DefaultProfileStroking

        /// <summary>
        /// Gets the default side slope corner stroking.
        /// </summary>
        /// <value>
        /// The default side slope corner stroking.
        /// </value>
        public static double DefaultSideSlopeCornerStroking
            {
            get
                {
                // Triggers the configuration reread like the other getters, although no variable
                // stands behind this particular value.
                InitializeDefaults ();
                return s_defaultSideSlopeCornerStroking;
                }
            } // DefaultSideSlopeCornerStroking

        /// <summary>
        /// Gets the default station lock flag.
        /// </summary>
        /// <value>
        /// The default station lock flag.
        /// </value>
        public static Boolean DefaultStationLock
            {
            get
                {
                InitializeDefaults();
                return s_defaultStationLock;
                }
            } // DefaultStationLock

        public static Boolean DefaultOverrideUnitLengthStation
            {
            get
                {
                // Reflects CIVIL_OVERRIDE_UNIT_LENGTH_STATIONING. While this is false, both
                // stationing adjusters return their input untouched.
                InitializeDefaults();
                return s_overrideUnitLengthStation;
                }
            } // DefaultOverrideUnitLengthStation

        public static Double DefaultUnitLengthStationingLength
            {
            get
                {
                InitializeDefaults();
                return s_unitLengthStationingLength;
                }
            } // DefaultUnitLengthStationingLength

        public static Double DefaultBestFitUpperEnvelope
            {
            get
                {
                // The best-fit defaults are neither cached nor monitored. Each access makes a
                // fresh configuration lookup and falls back to the literal shown, 5.0 here.
                return NamedSettings.GetDistanceConfigVariableValue("CIVIL_DEFAULT_BEST_FIT_UPPER_ENVELOPE", 5.0);
                }
            } // DefaultBestFitUpperEnvelope

        public static Double DefaultBestFitLowerEnvelope
            {
            get
                {
                // Same uncached lookup. The fallback is -5.0, the negative of the upper envelope's
                // 5.0.
                return NamedSettings.GetDistanceConfigVariableValue("CIVIL_DEFAULT_BEST_FIT_LOWER_ENVELOPE", -5.0);
                }
            } // DefaultBestFitLowerEnvelope

        public static Double DefaultBestFitCrestLength
            {
            get
                { 
                // Fresh lookup on every access, with a fallback of 300.0.
                return NamedSettings.GetDistanceConfigVariableValue("CIVIL_DEFAULT_BEST_FIT_CREST_LENGTH", 300.0);
                }
            } // DefaultBestFitCrestLength

        public static Double DefaultBestFitSagLength
            {
            get
                {
                return NamedSettings.GetDistanceConfigVariableValue("CIVIL_DEFAULT_BEST_FIT_SAG_LENGTH", 300.0);
                }
            } // DefaultBestFitSagLength

        public static Double DefaultBestFitMinimumLength
            {
            get
                {
                // Fresh lookup on every access, with a fallback of 50.0.
                return NamedSettings.GetDistanceConfigVariableValue("CIVIL_DEFAULT_BEST_FIT_MINIMUM_LENGTH", 50.0);
                }
            } // DefaultBestFitMinimumLength

        public static Boolean IsChordDefinedCurveSetting
            {
            get
                {
                // Reads the format settings registered under a fixed key. A missing settings
                // instance counts as false. Any nonzero integer stored in RadiusFormat makes this
                // check report chord-defined curves.
                IECInstance instance = FormatSettingsManager.Instance["{8DF6E6DF-7CFF-4c3a-B34C-EB36DA62B4A1}"].GetSettings ();
                if (null != instance && 0 != instance["RadiusFormat"].IntValue)
                    return true;
                return false;
                }
            } // IsChordDefinedCurveSetting

        #endregion // DEFAULTS

        /// <summary>
        /// Finds the distance "p" to adjust the raw profile PVI so extended geometry cuts through the raw profile pVI.
        /// </summary>
        /// <param name="baseElement">The base element.</param>
        /// <param name="extendedGeometry">The extended geometry.</param>
        /// <returns></returns>
        internal static double GetProfileShiftForExtendedGeoemtry (LinearElement baseElement, LinearElement extendedGeometry)
            {
            // Without extended geometry there is nothing to compensate, and when both starts
            // coincide the shift is zero as well. Otherwise the base start is projected onto the
            // extended geometry and the negated chord distance is returned. For example, a start
            // projecting 12.5 along the extension gives -12.5.
            if (null == extendedGeometry)
                return 0.0;
            if (ComparisonHelpers.PointsNearEqual (baseElement.StartPoint.Coordinates, extendedGeometry.StartPoint.Coordinates))
                return 0.0;

            // we know we can use PerpendicularAt so returned point will not be null.
            LinearPoint projectedPoint = extendedGeometry.ProjectPointOnPerpendicular (baseElement.StartPoint.Coordinates);

            // want to shift of is opposite the offset of projected point.
            return -1.0 * projectedPoint.ChordDistance;

            } // GetProfileShiftForExtendedGeoemtry

        /// <summary>
        /// Flattens a profile into one horizontal ProfileLine spanning the same start and end
        /// stations. Maximum uses the highest elevation of the profile's range and Minimum the
        /// lowest; None returns the input object itself. Any other enum value falls to the Minimum
        /// branch. Example: a profile from station 0 to 250 whose range runs from elevation 101.2
        /// to 108.7 becomes, under Maximum, a line from (0, 108.7) to (250, 108.7).
        /// </summary>
        internal static ProfileElement ApplyProfileAdjustment (ProfileElement profile, ProfileAdjustment adjustment)
            {
            switch (adjustment)
                {
                case ProfileAdjustment.None:
                    return profile;

                case ProfileAdjustment.Maximum:
                    {
                    DPoint3d start = profile.StartPoint.Coordinates;
                    DPoint3d end = profile.EndPoint.Coordinates;
                    double profileMax = profile.Range.High.Y;
                    double profileMin = profile.Range.Low.Y;
                    start.Y = profileMax;
                    end.Y = profileMax;
                    return new ProfileLine (start, end);
                    }

                case ProfileAdjustment.Minimum:
                default:
                    {
                    DPoint3d start = profile.StartPoint.Coordinates;
                    DPoint3d end = profile.EndPoint.Coordinates;
                    double profileMax = profile.Range.High.Y;
                    double profileMin = profile.Range.Low.Y;
                    start.Y = profileMin;
                    end.Y = profileMin;
                    return new ProfileLine (start, end);
                    }
                }
            } // ApplyProfileAdjustment

        /// <summary>
        /// Reports whether a complex is tangent-continuous: every neighbouring pair of sub-elements
        /// must meet end to start in both position and tangent. A non-complex element, or a complex
        /// with a single sub-element, yields no pairs and so returns true.
        /// </summary>
        private static bool CheckAlignmentIntegrity (LinearElement element)
            {
            List<LinearElement> allElements = new List<LinearElement> ();
            if (element is ProfileComplex)
                allElements.AddRange ((element as ProfileComplex).GetSubProfileElements ());
            else if (element is LinearComplex)
                allElements.AddRange ((element as LinearComplex).GetSubLinearElements ());

            if (allElements.Count > 1)
                for (int i = 0; i < allElements.Count - 1; i++)
                    {
                    if (!IsColinearAndCoincident(allElements[i], allElements[i + 1]))
                        return false;
                    }
            return true;
            } // CheckAlignmentIntegrity

        /// <summary>
        /// Builds the circular vertical curve at the middle PVI, treating station as X and
        /// elevation as Y. CorrectSign gives the stored radius its sign, and ComputePcCcPtFromPis
        /// locates the curve's start (PC), centre (CC) and end (PT). The arc is then created from
        /// PC to PT with that radius. Returns null when the grades do not deflect, because
        /// ComputePcCcPtFromPis then reports failure.
        /// </summary>
        private static ProfileCircularArc ComputeCircularProfileFromPis (PVI previous, PVI current, PVI next)
            {
            DPoint3d pt1 = new DPoint3d (previous.Station, previous.Elevation);
            DPoint3d pt2 = new DPoint3d (current.Station, current.Elevation);
            DPoint3d pt3 = new DPoint3d (next.Station, next.Elevation);
            double X = current.Radius;

            // Only the sign changes here; the magnitude stays the PVI's radius.
            CorrectSign (previous, current, next, ref X);

            DPoint3d pc = DPoint3d.Zero;
            DPoint3d cc = DPoint3d.Zero;
            DPoint3d pt = DPoint3d.Zero;
            if (ComputePcCcPtFromPis (pt1, pt2, pt3, X, out pc, out cc, out pt))
                {
                double delFl = 0.0;
                double delAl = 0.0;
                double delAr = 0.0;
                // Only the left and right angles are used below. The deflection, returned first,
                // is discarded.
                ComputePointsToAngles (pc, cc, pt, out delFl, out delAl, out delAr);

                // The nested conditional reduces to this: when SideOfLine2d of PT against the
                // PC-to-CC line returns -1, the start angle is -|delAr|; otherwise it is +|delAl|.
                double startAngle = ((BCMath.SideOfLine2d (pc.X, pc.Y, cc.X, cc.Y, pt.X, pt.Y) == -1) ? -1.0 : 1.0) > 0.0 ? Math.Abs (delAl) : -Math.Abs (delAr);
                ProfileCircularArc circularProfile = new ProfileCircularArc (pc, pt, X, startAngle);
                return circularProfile;
                }
            return null;
            } // ComputeCircularProfileFromPis

        /// <summary>
        /// Grade from this PVI to the next, as rise over run. Despite the local names, current is
        /// passed first, so the result is (next elevation - current elevation) / (next station -
        /// current station). For example, 10.0 at station 100 to 14.0 at station 300 gives 0.02.
        /// </summary>
        private static double ComputeGrade (PVI current, PVI next)
            {
            DPoint3d pt2 = new DPoint3d (current.Station, current.Elevation);
            DPoint3d pt1 = new DPoint3d (next.Station, next.Elevation);

            return ComputeGrade (pt2, pt1);
            } // ComputeGrade

        /// <summary>
        /// Adapter that turns three PVIs into (station, elevation) points and delegates to the
        /// point overload. The first output is the signed deflection at the middle PVI.
        /// </summary>
        private static void ComputePointsToAngles (PVI previous, PVI current, PVI next, out double dfl, out double al, out double ar)
            {
            DPoint3d pt1 = new DPoint3d (previous.Station, previous.Elevation);
            DPoint3d pt2 = new DPoint3d (current.Station, current.Elevation);
            DPoint3d pt3 = new DPoint3d (next.Station, next.Elevation);

            ComputePointsToAngles (pt1, pt2, pt3, out dfl, out al, out ar);
            } // ComputePointsToAngles

        /// <summary>
        /// Copies a profile onto another alignment's long section. The source is tested for tangent
        /// continuity, its PVIs are projected onto the target plan, and the profile is rebuilt from
        /// them. A null profile, a target without a linear definition, or an empty PVI list gives
        /// null.
        /// </summary>
        public static ProfileElement CopyAndProjectProfile (this ProfileEntity referenceProfile, LongSectionSpace targetSpace, bool notify = false)
            {
            if (null == referenceProfile ||
                null == (targetSpace?.LinearDefinition))
                return null;

            // The source's continuity decides whether the rebuilt profile must be continuous too.
            // When it must, CreateProfileFromPVI drops trailing PVIs until it is.
            bool existingChecks = CheckAlignmentIntegrity (referenceProfile.ProfileGeometry);
            List<PVI> pvis = Helpers.GetProfilePVIs (referenceProfile, targetSpace.LinearDefinition, notify);
            if (0 == pvis.Count)
                return null;

            return CreateProfileFromPVI (pvis, existingChecks, notify);
            } // CopyAndProjectProfile

        /// <summary>
        /// Sets the radius to its magnitude, negated when SideOfLine2d returns -1 for the next PVI
        /// against the line from the previous PVI to the current one. The sign thus follows which
        /// way the grades turn.
        /// </summary>
        private static void CorrectSign (PVI previous, PVI current, PVI next, ref double radius)
            {
            radius = Math.Abs (radius) * ((-1.0 == BCMath.SideOfLine2d (previous.Station, previous.Elevation,
                current.Station, current.Elevation, next.Station, next.Elevation)) ? -1 : 1);
            } // CorrectSign

        /// <summary>
        /// Builds a circular-curve profile in two passes over the PVI list, changing the PVIs in
        /// place. The first pass fixes each interior curve's horizontal half-lengths, deriving a
        /// radius from a tangent length where only the tangent length is given. The second pass
        /// emits each curve and the straight grade between consecutive curves. Returns null when
        /// the list is empty, when any curve cannot be computed, or when nothing of positive length
        /// results.
        /// </summary>
        private static ProfileElement CreateCircularProfileFromPVI (List<PVI> pvis)
            {
            if (null == pvis || 0 == pvis.Count)
                return null;

            // Only interior PVIs have a neighbour on both sides, so the first and last are
            // skipped; they keep whatever curve lengths they already carry.
            for (int i = 1; i < (pvis.Count - 1); i++)
                {
                if (0.0 != pvis[i].Radius)
                    {
                    ProfileCircularArc currentCircularProfile = ComputeCircularProfileFromPis (pvis[i - 1], pvis[i], pvis[i + 1]);
                    if (null == currentCircularProfile)
                        return null;
                    // The half-lengths are horizontal: they are station distances from the VPI to
                    // the curve's start and to its end. The tangent-line step below relies on
                    // them.
                    pvis[i].CurveLengthLeft = currentCircularProfile.VPIPoint.X - currentCircularProfile.StartPoint.Coordinates.X;
                    pvis[i].CurveLengthRight = currentCircularProfile.EndPoint.Coordinates.X - currentCircularProfile.VPIPoint.X;
                    }
                else if (0.0 != pvis[i].Tangent)
                    {
                    // ComputePointsToAngles returns the deflection first; bs receives it despite
                    // its name, and oc and fs go unused.
                    double bs, oc, fs;
                    ComputePointsToAngles (pvis[i - 1], pvis[i], pvis[i + 1], out bs, out oc, out fs);
                    // Radius from tangent length and deflection, R = T / tan(|Δ|/2). For example,
                    // a 50-unit tangent with a deflection of 0.1 rad gives 50 / tan(0.05) ≈ 999.2.
                    pvis[i].Radius = ComputeRadiusFromTangentDelta (pvis[i].Tangent, bs);
                    ProfileCircularArc currentCircularProfile = ComputeCircularProfileFromPis (pvis[i - 1], pvis[i], pvis[i + 1]);
                    if (null == currentCircularProfile)
                        return null;
                    pvis[i].CurveLengthLeft = currentCircularProfile.VPIPoint.X - currentCircularProfile.StartPoint.Coordinates.X;
                    pvis[i].CurveLengthRight = currentCircularProfile.EndPoint.Coordinates.X - currentCircularProfile.VPIPoint.X;
                    }
                } // for loop pvis

            List<ProfileElement> profiles = new List<ProfileElement> ();
            // The second pass walks each span from PVI i to PVI i+1, first adding the curve at PVI
            // i when it has one.
            for (int i = 0; i < (pvis.Count - 1); i++)
                {
                // Skipping i = 0 keeps the start PVI free of curves, and the loop bound means the
                // end PVI is never the i of this loop.
                if ((0 < i) && (0.0 != pvis[i].Radius))
                    {
                    ProfileCircularArc currentCircularProfile = ComputeCircularProfileFromPis (pvis[i - 1], pvis[i], pvis[i + 1]);
                    if (null == currentCircularProfile)
                        return null;
                    // Zero-length arcs are dropped rather than added as degenerate pieces.
                    if (0.0 < currentCircularProfile.Length)
                        profiles.Add (currentCircularProfile);
                    }
                // A straight grade is inserted only where the span between two PVIs is longer than
                // the two curve halves reaching into it. When the two match within tolerance the
                // curves meet directly, and when they overlap no line is added here.
                double profileSpan = pvis[i + 1].Station - pvis[i].Station;
                double pviSpan = pvis[i].CurveLengthRight + pvis[i + 1].CurveLengthLeft;
                if (!ComparisonHelpers.DistancesNearEqual (profileSpan, pviSpan) && (profileSpan > pviSpan))
                    {
                    // The line runs along the grade joining the two PVIs, from the end of the left
                    // curve to the start of the right one. Example: PVIs at (100, 10) and (300,
                    // 14) with half-lengths 40 and 60 have a grade of 0.02, so the line runs from
                    // (140, 10.8) to (240, 12.8).
                    double gradeBetween = ComputeGrade (pvis[i], pvis[i + 1]);
                    DPoint3d pvi1End = DPoint3d.Zero;

                    pvi1End.X = pvis[i].Station + pvis[i].CurveLengthRight;
                    pvi1End.Y = pvis[i].Elevation + (gradeBetween * pvis[i].CurveLengthRight);

                    DPoint3d start = DPoint3d.Zero;

                    start.X = pvis[i + 1].Station - pvis[i + 1].CurveLengthLeft;
                    start.Y = pvis[i + 1].Elevation - (gradeBetween * pvis[i + 1].CurveLengthLeft);

                    ProfileLine currentLine = new ProfileLine (pvi1End, start);
                    if (null == currentLine)
                        return null;
                    if (currentLine.Length > 0.0)
                        profiles.Add (currentLine);
                    } // linear profile
                } // for loop pvis
            // A single piece is returned bare; two or more are wrapped in a ProfileComplex in PVI
            // order.
            if (0 == profiles.Count)
                return null;
            else if (1 == profiles.Count)
                return profiles[0];
            else
                return new ProfileComplex (profiles.ToArray ());
            } // CreateCircularProfileFromPVI

        /// <summary>
        /// Parabolic counterpart of CreateCircularProfileFromPVI. It reads the curve lengths
        /// already stored on each PVI instead of deriving them. With allowOverlaps false, it first
        /// rejects any span whose two curve halves exceed the station distance between the PVIs,
        /// showing a user message and returning null.
        /// </summary>
        private static ProfileElement CreateParabolicProfileFromPVI (List<PVI> pvis, bool allowOverlaps)
            {
            if (null == pvis || 0 == pvis.Count)
                return null;
            if (!allowOverlaps)
                {
                for (int i = 0; i < (pvis.Count - 1); i++)
                    {
                    double profileSpan = pvis[i + 1].Station - pvis[i].Station;
                    double pviSpan = pvis[i].CurveLengthRight + pvis[i + 1].CurveLengthLeft;
                    if (!ComparisonHelpers.DistancesNearEqual (profileSpan, pviSpan) && (profileSpan < pviSpan))
                        {
                        NotificationManager.OutputErrorMessage (StringLocalizer.Instance.GetLocalizedString ("SolutionContainsOverlaps"));
                        return null;
                       }
                    }
                }
            List<ProfileElement> profiles = new List<ProfileElement> ();
            for (int i = 0; i < (pvis.Count - 1); i++)
                {
                // A parabola is built at an interior PVI typed Parabola that has a nonzero right
                // half-length. The first PVI is skipped, and the loop bound excludes the last.
                if ((0 < i) && (ProfileElementType.Parabola == pvis[i].ElementType) && (0.0 != pvis[i].CurveLengthRight))
                    {
                    // The incoming and outgoing grades place the curve's start on the back grade
                    // and its end on the forward grade. Example: a VPI at (500, 20) with
                    // half-lengths of 100 each and grades of 0.03 and -0.01 gives start (400, 17),
                    // end (600, 19), side vectors (100, 3) and (100, -1), and length 200.
                    double left = ComputeGrade (pvis[i - 1], pvis[i]);
                    double right = ComputeGrade (pvis[i], pvis[i + 1]);

                    DPoint3d pt1 = DPoint3d.Zero;
                    pt1.X = pvis[i].Station - pvis[i].CurveLengthLeft;
                    pt1.Y = pvis[i].Elevation - (left * pvis[i].CurveLengthLeft);

                    DPoint3d pt2 = DPoint3d.Zero;
                    pt2.X = pvis[i].Station;
                    pt2.Y = pvis[i].Elevation;

                    DPoint3d pt3 = DPoint3d.Zero;
                    pt3.X = pvis[i].Station + pvis[i].CurveLengthRight;
                    pt3.Y = pvis[i].Elevation + (right * pvis[i].CurveLengthRight);

                    DPoint3d left1 = new DPoint3d (pt2.X - pt1.X, pt2.Y - pt1.Y);
                    DPoint3d right1 = new DPoint3d (pt3.X - pt2.X, pt3.Y - pt2.Y);

                    // The curve is defined by its VPI, the two side vectors and the total
                    // horizontal length.
                    ProfileParabola crestOrSag = new ProfileParabola (pt2, left1, right1, Math.Abs (pvis[i].CurveLengthLeft + pvis[i].CurveLengthRight));
                    if (null == crestOrSag)
                        return null;
                    if (0.0 < crestOrSag.Length)
                        profiles.Add (crestOrSag);
                    } // parabolic profile
                // Same straight-grade insertion as in the circular builder: a line only fills the
                // part of a span not covered by the neighbouring curve halves.
                double profileSpan = pvis[i + 1].Station - pvis[i].Station;
                double pviSpan = pvis[i].CurveLengthRight + pvis[i + 1].CurveLengthLeft;
                if (!ComparisonHelpers.DistancesNearEqual (profileSpan, pviSpan) && (profileSpan > pviSpan))
                    {
                    double gradeBetween = ComputeGrade (pvis[i], pvis[i + 1]);
                    DPoint3d pvi1End = DPoint3d.Zero;

                    pvi1End.X = pvis[i].Station + pvis[i].CurveLengthRight;
                    pvi1End.Y = pvis[i].Elevation + (gradeBetween * pvis[i].CurveLengthRight);

                    DPoint3d start = DPoint3d.Zero;

                    start.X = pvis[i + 1].Station - pvis[i + 1].CurveLengthLeft;
                    start.Y = pvis[i + 1].Elevation - (gradeBetween * pvis[i + 1].CurveLengthLeft);

                    ProfileLine currentLine = new ProfileLine (pvi1End, start);
                    if (null == currentLine)
                        return null;
                    if (currentLine.Length > 0.0)
                        profiles.Add (currentLine);
                    } // linear profile
                } // for loop pvis
            if (0 == profiles.Count)
                return null;
            else if (1 == profiles.Count)
                return profiles[0];
            else
                return new ProfileComplex (profiles.ToArray ());
            } // CreateParabolicProfileFromPVI

        /// <summary>
        /// Chooses the circular builder when any PVI is a circular arc, and otherwise the parabolic
        /// builder with overlaps allowed. When checkAlignment is set and the result is not
        /// tangent-continuous, the last PVI is removed from the caller's list and the whole build
        /// is retried. The list shrinks by one per failed attempt until the result is continuous or
        /// no PVIs remain.
        /// </summary>
        private static ProfileElement CreateProfileFromPVI (List<PVI> pvis, bool checkAlignment, bool notify = false)
            {
            if (null == pvis || 0 == pvis.Count)
                return null;

            bool hasCircular = false;
            bool hasParabolic = false;

            foreach (PVI pvi in pvis)
                {
                if (ProfileElementType.CircularArc == pvi.ElementType)
                    hasCircular = true;
                else if (ProfileElementType.Parabola == pvi.ElementType)
                    hasParabolic = true;
                }

            // Mixed curve types are reported but not rejected; the circular builder then handles
            // the whole list.
            if (hasCircular && hasParabolic)
                NotificationManager.OutputErrorMessage (StringLocalizer.Instance.GetLocalizedString ("ProfileContainsMixedCurveTypes"));

            ProfileElement returnProfile = null;

            if (hasCircular)
                returnProfile = CreateCircularProfileFromPVI (pvis);
            else
                returnProfile = CreateParabolicProfileFromPVI (pvis, true);

            // A builder that produced nothing ends the attempt, with no retry for this case.
            if (null == returnProfile)
                return null;

            if (checkAlignment && (false == CheckAlignmentIntegrity (returnProfile)))
                {
                if (pvis.Count > 0)
                    {
                    // projection of extended profile PVIs to a closed plan segment
                    // (eg. after overlap) can default to initial point.
                    // so we remove last profile PVI and recalculate until everything
                    // fits.
                    pvis.RemoveAt (pvis.Count - 1);
                    // Recursion depth is bounded by the PVI count, because each attempt removes
                    // one entry and an empty list returns null at the top.
                    returnProfile = CreateProfileFromPVI (pvis, checkAlignment, notify);
                    }
                else
                    {
                    NotificationManager.OutputErrorMessage (StringLocalizer.Instance.GetLocalizedString ("IntegrityProjectedProfileFailed"));
                    return null;
                    }
                }
            return returnProfile;
            } // CreateProfileFromPVI

        /// <summary>
        /// Turns the reference profile into a PVI list and re-stations it against another plan
        /// alignment. The list starts and ends with plain points at the profile's end points.
        /// Between them come the junction of each pair of consecutive lines, each parabola's VPI
        /// with its half-lengths, and each circular arc's VPI with its radius. Each station is then
        /// moved onto the target plan: the station is located on the reference alignment and that
        /// point is projected perpendicularly onto the target.
        /// </summary>
        private static List<PVI> GetProfilePVIs (ProfileEntity referenceProfile, LinearEntity2dInPlan targetPlanEntity, bool notify = false)
            {
            List<PVI> pviList = new List<PVI> ();
            // Anything that is not a ProfileElement gives an empty list, which
            // CopyAndProjectProfile treats as failure.
            ProfileElement profile = referenceProfile.BaseGeometry as ProfileElement;
            if (null == profile)
                return pviList;

            PVI first = new PVI ();
            first.ElementType = ProfileElementType.Line;
            first.Station = profile.StartPoint.Coordinates.X;
            first.Elevation = profile.StartPoint.Coordinates.Y;
            pviList.Add (first);
            List<ProfileElement> subProfiles = new List<ProfileElement> ();
            // start
            if (profile is ProfileComplex)
                subProfiles.AddRange ((profile as ProfileComplex).GetSubProfileElements ());
            else
                subProfiles.Add (profile);

            // project unadjusted PVIs
            for (int j = 0; j < subProfiles.Count; j++)
                {
                // Two lines in a row meet at a grade break, so the end of the first becomes a PVI.
                // A line next to a curve adds nothing, because the curve's own VPI already marks
                // that vertex.
                if ((subProfiles[j] is ProfileLine) && ((j + 1) < subProfiles.Count) && (subProfiles[j + 1] is ProfileLine))
                    {
                    PVI current = new PVI ();
                    current.ElementType = ProfileElementType.Line;
                    ProfileLine profileLine = subProfiles[j] as ProfileLine;
                    current.Station = profileLine.EndPoint.Coordinates.X;
                    current.Elevation = profileLine.EndPoint.Coordinates.Y;
                    pviList.Add (current);
                    }
                else if (subProfiles[j] is ProfileParabola)
                    {
                    PVI current = new PVI ();
                    current.ElementType = ProfileElementType.Parabola;
                    ProfileParabola parabola = subProfiles[j] as ProfileParabola;
                    current.Station = parabola.VPIPoint.X;
                    current.Elevation = parabola.VPIPoint.Y;
                    current.CurveLengthLeft = parabola.VPIPoint.X - parabola.StartPoint.Coordinates.X;
                    current.CurveLengthRight = parabola.EndPoint.Coordinates.X - parabola.VPIPoint.X;
                    pviList.Add (current);
                    }
                else if (subProfiles[j] is ProfileCircularArc)
                    {
                    PVI current = new PVI ();
                    current.ElementType = ProfileElementType.CircularArc;
                    ProfileCircularArc circularArc = subProfiles[j] as ProfileCircularArc;
                    current.Station = circularArc.VPIPoint.X;
                    current.Elevation = circularArc.VPIPoint.Y;
                    // Arcs carry only their radius; CreateCircularProfileFromPVI derives their
                    // half-lengths later.
                    current.Radius = circularArc.Radius;
                    pviList.Add (current);
                    }
                } // end for

            PVI last = new PVI();
            last.ElementType = ProfileElementType.Line;
            last.Station = profile.EndPoint.Coordinates.X;
            last.Elevation = profile.EndPoint.Coordinates.Y;
            pviList.Add (last);

            // project PVIs
            for (int i = 0; i < pviList.Count; i++)
                {
                // A zero offset takes the point on the reference alignment itself, at the PVI's
                // station.
                LinearPoint geometryStationPoint = referenceProfile.HorizontalReference.BaseGeometry.GetPointAtDistanceOffset (pviList[i].Station, 0.0);
                // A station beyond the reference alignment, or no point at all, stops the
                // projection; notify only decides whether a message is shown. PVIs from this index
                // on keep their source stations.
                if (null == geometryStationPoint || geometryStationPoint.IsOnExtension)
                    {
                    if (!notify)
                        break;
                    NotificationManager.OutputErrorMessage (StringLocalizer.Instance.GetLocalizedString ("ProfileIsLongerThanPlan"));
                    break;
                    }
                // Perpendicular projection onto the target plan. A null result stops the loop in
                // the same way.
                LinearPoint vpiPointOnPlan = targetPlanEntity.BaseGeometry.ProjectPointOnPerpendicular (geometryStationPoint.Coordinates);
                if (null == vpiPointOnPlan)
                    {
                    if (!notify)
                        break;
                    NotificationManager.OutputErrorMessage (StringLocalizer.Instance.GetLocalizedString ("VpiDoesNotProject"));
                    break;
                    }

                // The distance on extension is added, so a PVI whose foot lies past either end of
                // the target gets a station beyond that end.
                pviList[i].Station = vpiPointOnPlan.DistanceAlong + vpiPointOnPlan.DistanceOnExtension;
                } // for end

            // When the target runs the opposite way, the projected stations descend. Reversing the
            // list, based on the first and last stations only, restores ascending order for the
            // builders.
            if ((pviList.Count > 0) && (pviList[0].Station > pviList[pviList.Count - 1].Station))
                {
                pviList.Reverse ();
                }
            return pviList;
            } // GetProfilePVIs

        /// <summary>
        /// Strokes an element into a point collection according to the selection option. A closed
        /// circular arc is first replaced through ReplaceClosedArcWithComplex. A non-positive
        /// linear step is raised to ELEMENT_EXTENSION_DISTANCE, so step stroking yields little
        /// beyond the end points. Options the switch does not handle leave the collection null.
        /// </summary>
        public static LinearPointCollection GetLinearPointCollectionBySelection_ (this LinearElement elementIn, PointSelectionOption pointSelection, double linearStroking, double curveStroking)
            {
            LinearElement element = (elementIn is CircularArc) ? (elementIn as CircularArc).ReplaceClosedArcWithComplex (false) : elementIn;

            LinearPointCollection lpColl = null;
            if (linearStroking <= 0.0)
                linearStroking = ELEMENT_EXTENSION_DISTANCE; // overload selection so no stroking for a simple call

            switch (pointSelection)
                {
                case PointSelectionOption.StrokeByTolerance:
                    {
                    // Strokes by step along the chord first. For a positive curve tolerance, the
                    // same collection is then densified by chord tolerance.
                    lpColl = element.StrokeByStep (linearStroking, StrokingByStepMethod.ByChord);
                    if (curveStroking > 0.0)
                        lpColl = element.StrokeByChord (curveStroking, lpColl);
                    }
                    break;

                case PointSelectionOption.StrokeByNumber:
                    // Despite the option name, this strokes only at distance 0 and at the full
                    // length, giving the two end points.
                    lpColl = element.StrokeByDistances (new double[] { 0.0, element.Length });
                    break;

                case PointSelectionOption.Ends:
                    lpColl = element.StrokeByEndPoints ();
                    break;

                case PointSelectionOption.MidPoint:
                    DPoint3d[] stations = new DPoint3d[1];
                    // The centroid uses the default curve stroking tolerance, whose getter rereads
                    // configuration when the cache is stale.
                    stations[0] = element.GetCentroid (Helpers.DefaultCurveStroking);

                    // if point is X = 0.0, Y = 0.0 then just return the mid point of the arc
                    // as the point will be inaccurate.
                    if ((stations[0].X == 0.0) && (stations[0].Y == 0.0))
                        stations[0] = element.GetPointAtDistanceOffset (element.Length / 2.0, 0.0).Coordinates;

                    // The collection holds the single chosen point, tied to the element.
                    lpColl = new LinearPointCollection (stations, element);
                    break;
                }

            // Spline stroking is cleaned of duplicate points. The flag ends true when the element
            // itself or any nested sub-element is a BSpline; the loop stops at the first one
            // found.
            bool isSpline = element is BSpline;
            LinearComplex complex = element as LinearComplex;
            if (null != complex)
                {
                foreach (LinearElement currentElement in complex.GetNestedSubLinearElements ())
                    {
                    isSpline = currentElement is BSpline;
                    if (isSpline)
                        break;
                    }
                }
            if (isSpline)
                lpColl.RemoveDuplicates (Helpers.DefaultPointToPointTolerance);
            return lpColl;
            } // GetLinearPointCollectionBySelection_

        /// <summary>
        /// Sometimes names overlap, at least for different feature types.  This is an attempt to isolate names
        /// by corridor and also translate to a unique name. Uses the feature type to convert.
        /// </summary>
        /// <param name="intSurfaceFeatureType">Surface feature type as an int.</param>
        /// <returns>Unique DTM name suitable for a corridor essentially based on extra surface type option.</returns>
        public static DTMFeatureType ConvertFromSurfaceFeatureType (int intSurfaceFeatureType)
            {
            // The integer is cast without a range check, so unknown values reach the default
            // branch of the enum overload and throw.
            return ConvertFromSurfaceFeatureType ((SurfaceFeatureType)intSurfaceFeatureType);
            } // end ConvertFromSurfaceFeatureType

        /// <summary>
        /// Sometimes names overlap, at least for different feature types.  This is an attempt to isolate names
        /// by corridor and also translate to a unique name. Uses the feature type to convert.
        /// </summary>
        public static DTMFeatureType ConvertFromSurfaceFeatureType(SurfaceFeatureType surfaceFeatureType)
            {
            // Several surface types share a DTM type: TriangleBreakLine and GraphicBreak both
            // become GraphicBreak, so a TriangleBreakLine comes back as GraphicBreak after a round
            // trip through ConvertToSurfaceFeatureType. Boundary maps to ProjectionBoundary and
            // Point maps to RandomSpots. Unlisted values throw.
            switch (surfaceFeatureType)
                {
                    case SurfaceFeatureType.Boundary:
                        return DTMFeatureType.ProjectionBoundary;
                    case SurfaceFeatureType.BreakLine:
                        return DTMFeatureType.BreakLine;
                    case SurfaceFeatureType.SoftBreakLine:
                        return DTMFeatureType.SoftBreakLine;
                    case SurfaceFeatureType.TriangleBreakLine:
                        return DTMFeatureType.GraphicBreak;
                    case SurfaceFeatureType.Contour:
                        return DTMFeatureType.ContourLine;
                    case SurfaceFeatureType.Hole:
                        return DTMFeatureType.Hole;
                    case SurfaceFeatureType.Island:
                        return DTMFeatureType.Island;
                    case SurfaceFeatureType.Void:
                        return DTMFeatureType.Void;
                    case SurfaceFeatureType.DrapeVoid:
                        return DTMFeatureType.DrapeVoid;
                    case SurfaceFeatureType.Point:
                        return DTMFeatureType.RandomSpots;
                    case SurfaceFeatureType.BreakVoid:
                        return DTMFeatureType.BreakVoid;
                    case SurfaceFeatureType.DrapeBoundary:
                        return DTMFeatureType.DrapeBoundary;
                    case SurfaceFeatureType.GraphicBreak:
                        return DTMFeatureType.GraphicBreak;
                    default:
                        throw new Exception("No equivalent DTM type");
                }
            } // end ConvertFromSurfaceFeatureType

        /// <summary>
        /// Converts a DTM feature type to the equivalent surface feature type.
        /// </summary>
        /// <param name="dtmFeatureType">DTM feature type.</param>
        /// <returns>Equivalent surface feature type.</returns>
        public static SurfaceFeatureType ConvertToSurfaceFeatureType (DTMFeatureType dtmFeatureType)
            {
            // Reverse mapping that folds related DTM types together: ProjectionBoundary and
            // VoidLine give Boundary, Hole and HoleLine give Hole, and Void and VoidLine2 give
            // Void. Any unlisted DTM type throws.
            switch (dtmFeatureType)
                {
                case DTMFeatureType.ProjectionBoundary:
                case DTMFeatureType.VoidLine:
                    return SurfaceFeatureType.Boundary;

                case DTMFeatureType.BreakLine:
                    return SurfaceFeatureType.BreakLine;

                case DTMFeatureType.SoftBreakLine:
                    return SurfaceFeatureType.SoftBreakLine;

                case DTMFeatureType.ContourLine:
                    return SurfaceFeatureType.Contour;

                case DTMFeatureType.Hole:
                case DTMFeatureType.HoleLine:
                    return SurfaceFeatureType.Hole;

                case DTMFeatureType.Island:
                    return SurfaceFeatureType.Island;

                case DTMFeatureType.Void:
                case DTMFeatureType.VoidLine2:
                    return SurfaceFeatureType.Void;

                case DTMFeatureType.DrapeVoid:
                    return SurfaceFeatureType.DrapeVoid;

                case DTMFeatureType.RandomSpots:
                    return SurfaceFeatureType.Point;

                case DTMFeatureType.BreakVoid:
                    return SurfaceFeatureType.BreakVoid;

                case DTMFeatureType.DrapeBoundary:
                    return SurfaceFeatureType.DrapeBoundary;

                case DTMFeatureType.GraphicBreak:
                    return SurfaceFeatureType.GraphicBreak;

                default:
                    throw new Exception ("No equivalent DTM type");
                }
            } // end ConvertToSurfaceFeatureType

        /// <summary>
        /// Gets a single interval from passed LinearEntity2d
        /// </summary>
        /// <param name="element"></param>
        /// <param name="item"></param>
        /// <returns></returns>
        public static LinearEntity2d GetSingleIntervalFromLinearEntity (LinearEntity2d element, int item)
            {
            // Returns null when the index is at or past the interval count.
            if (element.IntervalsCount > item)
                return element.GetIntervalAt (item);
            return null;
            } // end GetSingleIntervalFromLinearEntity

        /// <summary>
        /// Gets a single linearElement from a LinearComplex
        /// </summary>
        /// <param name="element"></param>
        /// <returns></returns>
        public static LinearElement GetSingleLinearElementFromComplex (LinearElement element)
            {
            // Unwraps a complex whose nested sub-elements amount to exactly one element. In every
            // other case, including non-complex input, the input is returned unchanged.
            if (element is LinearComplex)
                {
                LinearComplex myComplex = element as LinearComplex;
                LinearElement[] elements = myComplex.GetNestedSubLinearElements ();
                if (1 == elements.Length)
                    return elements[0];
                }
            return element;
            } // end GetSingleLinearElementFromComplex

        /// <summary>
        /// True when the rule entry found for linEntity2's end points is the same entity as the
        /// first entry whose start touches linEntity1's end. A null from either lookup gives false.
        /// </summary>
        public static Boolean IsNextAdjacentClosedComplexEntities (LinearEntity2d linEntity1, LinearEntity2d linEntity2, ComplexRuleWrapper rule)
            {
            LinearEntity2d nextEntityInOrder = null;
            LinearEntity2d linEntity2OriginalEntity =
                GetOriginalLinearEntityFromComplexRule (linEntity2, rule, ComplexRuleEntry.ComplexRuleEntryOptions.ActualEntry);
            nextEntityInOrder =
                GetNextAdjacentEntityFromClosedComplexRule (linEntity1, rule);

            if (nextEntityInOrder != null &&
                nextEntityInOrder.Equals (linEntity2OriginalEntity))
                return true;
            return false;
            } // IsNextAdjacentClosedComplexEntities

        /// <summary>
        /// Public form that discards the position found in the nested entry list.
        /// </summary>
        public static LinearEntity2d GetOriginalLinearEntityFromComplexRule (LinearEntity2d linEntity, ComplexRuleWrapper rule, ComplexRuleEntry.ComplexRuleEntryOptions option)
            {
            Int32 index;
            return GetOriginalLinearEntityFromComplexRule (linEntity, rule, option, out index);
            } // GetOriginalLinearEntityFromComplexRule

        /// <summary>
        /// Finds the rule entry whose geometry has the entity's start and end points. It returns
        /// that entry's entity for ActualEntry, or the entity after or before it in the nested
        /// entry list for the other options. A null input, no matching entry or an out-of-range
        /// neighbour returns null. index holds the returned entry's position, or -1.
        /// </summary>
        private static LinearEntity2d GetOriginalLinearEntityFromComplexRule (LinearEntity2d linEntity, ComplexRuleWrapper rule, ComplexRuleEntry.ComplexRuleEntryOptions option, out Int32 index)
            {
            index = -1;
            if (null == linEntity ||
                null == linEntity.BaseGeometry)
                {
                return null;
                }
            DPoint3d start = linEntity.BaseGeometry.StartPoint.Coordinates;
            DPoint3d end = linEntity.BaseGeometry.EndPoint.Coordinates;

            ComplexRuleEntry entry = rule.GetEntryBy2Points (start, end);
            if (null == entry)
                {
                // this may mean that the endpoints of the entity do not match the original after
                // one or more element simplifications.
                return null;
                }

            if (ComplexRuleEntry.ComplexRuleEntryOptions.ActualEntry == option)
                {
                // For ActualEntry, the index is the matched entry's own Index.
                index = entry.Index;
                return entry.LinearEntity2d;
                }

            IList<ComplexRuleEntry> entryList = rule.GetNestedEntryList ();

            if (ComplexRuleEntry.ComplexRuleEntryOptions.NextEntry == option)
                {
                // get the next entry
                if (entry.Index < (entryList.Count - 1))
                    {
                    // Next and previous use the matched entry's Index as a position in the nested
                    // entry list, so the first entry has no previous entry and the last has no
                    // next one.
                    index = entry.Index + 1;
                    return (entryList[index]).LinearEntity2d;
                    }
                }
            else if (ComplexRuleEntry.ComplexRuleEntryOptions.PreviousEntry == option)
                {
                // get previous entry
                if (entry.Index > 0)
                    {
                    index = entry.Index-1;
                    return (entryList[index]).LinearEntity2d;
                    }
                }
            return null;
            } // GetOriginalLinearEntityFromComplexRule

        /// <summary>
        /// This method is used to match an element with its successor based on topology within a
        /// member of a closed complex.
        /// </summary>
        /// <param name="linEntity"></param>
        /// <param name="rule">complex rule</param>
        /// <returns></returns>
        public static LinearEntity2d GetNextAdjacentEntityFromClosedComplexRule (LinearEntity2d linEntity, ComplexRuleWrapper rule)
            {
            // Returns the first entry, in nested order, whose start point coincides with the
            // entity's end point. Only stored geometry is compared, not entry direction. No
            // coincidence, or a null entity, gives null.
            if (null == linEntity ||
                null == linEntity.BaseGeometry)
                {
                return null;
                }
            DPoint3d start = linEntity.BaseGeometry.StartPoint.Coordinates;
            DPoint3d end = linEntity.BaseGeometry.EndPoint.Coordinates;

            IList<ComplexRuleEntry> entryList = rule.GetNestedEntryList ();
            // get the next entry
            foreach (ComplexRuleEntry entry in entryList)
                {
                if (ComparisonHelpers.PointsNearEqual (entry.LinearEntity2d.BaseGeometry.StartPoint.Coordinates, end))
                    {
                    return (entry.LinearEntity2d);
                    }
                }
            return null;
            } // GetNextAdjacentEntityFromClosedComplexRule

        /// <summary>
        /// Defaults to a deep search over the nested entry list.
        /// </summary>
        public static ProfileEntity GetOriginalProfileEntityFromComplexRule (ProfileEntity linEntity, ComplexProfileToProfilesRule rule, ComplexRuleEntry.ComplexRuleEntryOptions option)
            {
            return GetOriginalProfileEntityFromComplexRule (linEntity, rule, option, true);
            }

        /// <summary>
        /// Locates the rule entry that holds the given profile and returns it or a neighbour. An
        /// entry matches when its end points equal the profile's end points in either order, or
        /// when both profile end points lie on it with zero offset and off the extension. A
        /// non-matching entry is searched further. An entry ruled by its own complex profile rule
        /// is searched recursively with a deep search, and any hit is returned at once. A complex
        /// entry geometry matches when any sub-element has the profile's end points.
        /// </summary>
        public static ProfileEntity GetOriginalProfileEntityFromComplexRule (ProfileEntity linEntity, ComplexProfileToProfilesRule rule, ComplexRuleEntry.ComplexRuleEntryOptions option, Boolean deepSearch)
            {
            ProfileEntity currentEntity = null;
            ProfileEntity origEntity=null;
            ProfileEntity returnEntity = null;
            if (null==linEntity ||
                null==linEntity.BaseGeometry)
                {
                return null;
                }
            DPoint3d start = linEntity.BaseProfileGeometry.StartPoint.Coordinates;
            DPoint3d end = linEntity.BaseProfileGeometry.EndPoint.Coordinates;
            bool found = false;

            IList<ComplexRuleEntry> entryList;
            // A deep search walks the nested entries; a shallow one walks only the rule's direct
            // entries.
            if (deepSearch)
                entryList = rule.GetNestedEntryList ();
            else
                entryList = rule.GetEntryList ();

            foreach (ComplexRuleEntry entry in entryList)
                {
                ProfileEntity entryProfile = entry.LinearEntity2d as ProfileEntity;
                if (ComparisonHelpers.PointsNearEqual (entryProfile.BaseProfileGeometry.StartPoint.Coordinates, start) &&
                    ComparisonHelpers.PointsNearEqual (entryProfile.BaseProfileGeometry.EndPoint.Coordinates, end))
                    {
                    currentEntity = entryProfile;
                    }
                else if (ComparisonHelpers.PointsNearEqual (entryProfile.BaseProfileGeometry.StartPoint.Coordinates, end) &&
                     ComparisonHelpers.PointsNearEqual (entryProfile.BaseProfileGeometry.EndPoint.Coordinates, start))
                    {
                    currentEntity = entryProfile;
                    }
                else
                    {
                    // Containment test for a profile lying inside a longer entry: the start is
                    // tested first, and the end only if the start qualifies.
                    LinearPoint startPoint = entryProfile.BaseProfileGeometry.ProjectPointOnPerpendicular (start);
                    if (!startPoint.IsOnExtension && ComparisonHelpers.DistancesNearEqual (startPoint.Offset, 0.0))
                        {
                        LinearPoint endPoint = entryProfile.BaseProfileGeometry.ProjectPointOnPerpendicular (end);
                        if (!endPoint.IsOnExtension && ComparisonHelpers.DistancesNearEqual (endPoint.Offset, 0.0))
                            {
                            currentEntity = entryProfile;
                            }
                        }
                    }

                if (null == currentEntity)
                    {
                    if (entryProfile.GeometricRule is ComplexProfileToProfilesRule)
                        {
                        returnEntity = GetOriginalProfileEntityFromComplexRule (linEntity, entryProfile.GeometricRule as ComplexProfileToProfilesRule, option);
                        if (null != returnEntity)
                            return returnEntity;
                        }
                    else if (entryProfile.BaseProfileGeometry is ProfileComplex)
                        {
                        foreach (ProfileElement ent in entryProfile.BaseProfileGeometry as ProfileComplex)
                            {
                            if (ComparisonHelpers.PointsNearEqual (ent.StartPoint.Coordinates, start) &&
                                ComparisonHelpers.PointsNearEqual (ent.EndPoint.Coordinates, end))
                                {
                                currentEntity = entryProfile;
                                }
                            else if (ComparisonHelpers.PointsNearEqual (ent.StartPoint.Coordinates, end) &&
                                ComparisonHelpers.PointsNearEqual (ent.EndPoint.Coordinates, start))
                                {
                                currentEntity = entryProfile;
                                }
                            }
                        }
                   }

                // ActualEntry returns on the matching iteration. NextEntry and PreviousEntry
                // return one iteration later, because found is set only after these tests.
                // NextEntry then gives that later entry, and PreviousEntry gives origEntity, which
                // holds the entity recorded on the matching iteration. A match in the last entry
                // therefore makes both of those options return null.
                if (ComplexRuleEntry.ComplexRuleEntryOptions.ActualEntry == option && currentEntity != null)
                    return currentEntity;
                else if (ComplexRuleEntry.ComplexRuleEntryOptions.NextEntry == option && found == true)
                    return entryProfile;
                else if (ComplexRuleEntry.ComplexRuleEntryOptions.PreviousEntry == option && found == true)
                    return origEntity;

                // found stays true once set. currentEntity is cleared so that each entry is judged
                // afresh.
                if (null != currentEntity)
                    found = true;

                origEntity = currentEntity;
                currentEntity = null;
                } // foreach

            return null;
            }// GetOriginalProfileEntityFromComplexRule

        /// <summary>
        /// Flattens nested complexes depth-first into one level, skipping null sub-elements. It
        /// builds a ClosedLinearComplex when the first start meets the last end, and a
        /// LinearComplex otherwise. A non-complex element is wrapped on its own; an empty result
        /// gives null.
        /// </summary>
        public static LinearElement CreateUnnestedLinearElement (LinearElement element)
            {
            ArrayList linearElementList = new ArrayList ();
            if (element is LinearComplex)
                {
                foreach (LinearElement subEl in (element as LinearComplex).GetSubLinearElements ())
                    {
                    if (null == subEl)
                        continue;
                    if (subEl is LinearComplex)
                        {
                        UnnestInternalComplex (linearElementList, subEl);
                        }
                    else
                        linearElementList.Add (subEl);
                    }
                }
            else
                {
                linearElementList.Add (element);
                }
            LinearElement[] newLinearElements = (LinearElement[])linearElementList.ToArray (typeof (LinearElement));
            if (0 == newLinearElements.Length)
                return null;
            // A single element whose start meets its own end also produces a ClosedLinearComplex.
            if (ComparisonHelpers.PointsNearEqual (newLinearElements[0].StartPoint.Coordinates, newLinearElements[newLinearElements.Length - 1].EndPoint.Coordinates))
                {
                return new ClosedLinearComplex (newLinearElements);
                }
            return new LinearComplex (newLinearElements);
            } // CreateUnnestedLinearElement

        /// <summary>
        /// Profile counterpart of CreateUnnestedLinearElement. It returns a ProfileComplex in every
        /// case, including an empty one, and has no closed variant.
        /// </summary>
        public static ProfileElement CreateUnnestedProfileElement (ProfileElement element)
            {
            ArrayList profileElementList = new ArrayList ();
            if (element is ProfileComplex)
                {
                foreach (ProfileElement subEl in (element as ProfileComplex).GetSubProfileElements ())
                    {
                    if (null == subEl)
                        continue;
                    if (subEl is ProfileComplex)
                        {
                        UnnestInternalComplex (profileElementList, subEl);
                        }
                    else
                        profileElementList.Add (subEl);
                    }
                }
            else
                {
                profileElementList.Add (element);
                }
            ProfileElement[] profileElements = (ProfileElement[])profileElementList.ToArray (typeof (ProfileElement));
            return new ProfileComplex (profileElements);
            }// CreateUnnestedProfileElement

        /// <summary>
        /// Chooses Forward or Reverse for each plan entity so that consecutive entities join at
        /// their nearest ends. For each pair, the closest of the four end-point combinations is
        /// found. If it uses the earlier entity's start, that entity is reversed; for the final
        /// pair, if it uses the later entity's end, the last entity is reversed. So each entity's
        /// direction depends only on the pair it forms with the entity after it, except for the
        /// last. Example: A from (0,0) to (10,0) and B from (20,0) to (10,0) give EndEnd at
        /// distance 0, so A stays Forward and B becomes Reverse.
        /// </summary>
        public static ComplexRuleEntry.DirectionEnum[] GetComplexDirectionsByProximity (LinearEntity2dInPlan[] entities)
            {
            // An empty array is rejected; a single entity stays Forward.
            if (entities.GetLength (0) <= 0)
                throw new Exception ("entities count must be greater than 0.");
            ComplexRuleEntry.DirectionEnum[] directions = new ComplexRuleEntry.DirectionEnum[entities.GetLength (0)];
            for (int i = 0; i < directions.GetLength (0); i++)
                directions[i] = ComplexRuleEntry.DirectionEnum.Forward;
            if (entities.GetLength (0) > 1)
                {
                for (int i = 1; i <= entities.GetLength (0) - 1; i++)
                    {
                    DPoint3d startPoint1 = entities[i - 1].Geometry.StartPoint.Coordinates;
                    DPoint3d endPoint1 = entities[i - 1].Geometry.EndPoint.Coordinates;
                    DPoint3d startPoint2 = entities[i].Geometry.StartPoint.Coordinates;
                    DPoint3d endPoint2 = entities[i].Geometry.EndPoint.Coordinates;
                    double[] distances = new double[4];
                    distances[(int)PointDistance.StartStart] = startPoint1.Distance (startPoint2);
                    distances[(int)PointDistance.StartEnd] = startPoint1.Distance (endPoint2);
                    distances[(int)PointDistance.EndStart] = endPoint1.Distance (startPoint2);
                    distances[(int)PointDistance.EndEnd] = endPoint1.Distance (endPoint2);
                    PointDistance minValue = PointDistance.StartStart;
                    // Strict less-than keeps the first minimum in enum order, so ties resolve
                    // toward StartStart, then StartEnd, EndStart and EndEnd.
                    double minDist = distances[(int)PointDistance.StartStart];
                    for (PointDistance p = PointDistance.StartStart; p <= PointDistance.EndEnd; p++)
                        {
                        if (distances[(int)p] < minDist)
                            {
                            minDist = distances[(int)p];
                            minValue = p;
                            }
                        }
                    if ((PointDistance.StartStart == minValue) || (PointDistance.StartEnd == minValue))
                        {
                        directions[i - 1] = ComplexRuleEntry.DirectionEnum.Reverse;
                        }
                    if (i == (entities.GetLength (0) - 1))
                        {
                        if ((PointDistance.StartEnd == minValue) || (PointDistance.EndEnd == minValue))
                            {
                            directions[i] = ComplexRuleEntry.DirectionEnum.Reverse;
                            }
                        }
                    } // for
                } // if
            return directions;
            } // GetComplexDirectionsByProximity

        /// <summary>
        /// Same nearest-end rule as the plan overload, applied to the geometry of profile entities.
        /// </summary>
        public static ComplexRuleEntry.DirectionEnum[] GetComplexDirectionsByProximity (ProfileEntity[] entities)
            {
            if (entities.GetLength (0) <= 0)
                throw new Exception ("entities count must be greater than 0.");
            ComplexRuleEntry.DirectionEnum[] directions = new ComplexRuleEntry.DirectionEnum[entities.GetLength (0)];
            for (int i = 0; i < directions.GetLength (0); i++)
                directions[i] = ComplexRuleEntry.DirectionEnum.Forward;
            if (entities.GetLength (0) > 1)
                {
                for (int i = 1; i <= entities.GetLength (0) - 1; i++)
                    {
                    DPoint3d startPoint1 = entities[i - 1].Geometry.StartPoint.Coordinates;
                    DPoint3d endPoint1 = entities[i - 1].Geometry.EndPoint.Coordinates;
                    DPoint3d startPoint2 = entities[i].Geometry.StartPoint.Coordinates;
                    DPoint3d endPoint2 = entities[i].Geometry.EndPoint.Coordinates;
                    double[] distances = new double[4];
                    distances[(int)PointDistance.StartStart] = startPoint1.Distance (startPoint2);
                    distances[(int)PointDistance.StartEnd] = startPoint1.Distance (endPoint2);
                    distances[(int)PointDistance.EndStart] = endPoint1.Distance (startPoint2);
                    distances[(int)PointDistance.EndEnd] = endPoint1.Distance (endPoint2);
                    PointDistance minValue = PointDistance.StartStart;
                    double minDist = distances[(int)PointDistance.StartStart];
                    for (PointDistance p = PointDistance.StartStart; p <= PointDistance.EndEnd; p++)
                        {
                        if (distances[(int)p] < minDist)
                            {
                            minDist = distances[(int)p];
                            minValue = p;
                            }
                        }
                    if ((PointDistance.StartStart == minValue) || (PointDistance.StartEnd == minValue))
                        {
                        directions[i - 1] = ComplexRuleEntry.DirectionEnum.Reverse;
                        }
                    if (i == (entities.GetLength (0) - 1))
                        {
                        if ((PointDistance.StartEnd == minValue) || (PointDistance.EndEnd == minValue))
                            {
                            directions[i] = ComplexRuleEntry.DirectionEnum.Reverse;
                            }
                        }
                    } // for
                } // if
            return directions;
            } // GetComplexDirectionsByProximity

            public static ComplexRuleEntry.DirectionEnum GetNextComplexDirectionByProximity (DPoint3d lastEndpoint, LinearEntity2dInPlan nextEntity)
            {
            // Reverse only when the previous end point is strictly closer to the next entity's end
            // than to its start; equal distances keep Forward.
            ComplexRuleEntry.DirectionEnum direction = ComplexRuleEntry.DirectionEnum.Forward;
            DPoint3d nextStartpoint = nextEntity.Geometry.StartPoint.Coordinates;
            DPoint3d nextEndpoint = nextEntity.Geometry.EndPoint.Coordinates;

            double dist_lastEndpoint_nextStartpoint = lastEndpoint.Distance(nextStartpoint);
            double dist_lastEndpoint_nextEndpoint = lastEndpoint.Distance(nextEndpoint);
            if( dist_lastEndpoint_nextEndpoint < dist_lastEndpoint_nextStartpoint )
                direction = ComplexRuleEntry.DirectionEnum.Reverse;

            return direction;
            } // GetNextComplexDirectionByProximity

        public static ComplexRuleEntry.DirectionEnum GetNextComplexDirectionByProximity(DPoint3d lastEndpoint, ProfileEntity nextEntity)
            {
            ComplexRuleEntry.DirectionEnum direction = ComplexRuleEntry.DirectionEnum.Forward;
            DPoint3d nextStartpoint = nextEntity.Geometry.StartPoint.Coordinates;
            DPoint3d nextEndpoint = nextEntity.Geometry.EndPoint.Coordinates;

            double dist_lastEndpoint_nextStartpoint = lastEndpoint.Distance(nextStartpoint);
            double dist_lastEndpoint_nextEndpoint = lastEndpoint.Distance(nextEndpoint);
            if (dist_lastEndpoint_nextEndpoint < dist_lastEndpoint_nextStartpoint)
                direction = ComplexRuleEntry.DirectionEnum.Reverse;

            return direction;
            } // GetNextComplexDirectionByProximity

        #region Construct3dElements

        /// <summary>
        /// Construct 2d Linear from a 3d Linear Element. This method will properly handle compound complex and ignore
        /// profile that could be associated with the linear element.
        /// </summary>
        /// <param name="linearElementReference">Reference linear element.</param>
        /// <returns>Projected Linear Element</returns>
        public static LinearElement Construct2dFrom3d (this LinearEntity3d linearElementReference)
            {
            // Collects plan pieces recursively and wraps them in one LinearComplex. If nothing is
            // collected, the result is null.
            List<LinearElement> linearElementList = new List<LinearElement> ();
            Helpers.ConstructPlanGeometry (linearElementReference.BaseGeometry, linearElementList);
            if (linearElementList.Count > 0)
                {
                LinearComplex complex = new LinearComplex (linearElementList.ToArray ());
                return complex;
                }
            return null;
            } // Construct2dFrom3d

        /// <summary>
        /// Appends plan geometry for one element to result. Compound elements contribute their plan
        /// definition, and complexes recurse into their sub-elements. Other profiled elements are
        /// reduced to vertices and cleaned of collinear points, then rebuilt: runs of vertices
        /// lying on one circle become arcs, with lines or line strings between them. Elements of
        /// any other kind add nothing.
        /// </summary>
        internal static void ConstructPlanGeometry (LinearElement geometry, List<LinearElement> result)
            {
            CompoundElement compound = geometry as CompoundElement;
            if (null != compound)
                {
                result.Add (compound.PlanDefinition);
                }
            else if (geometry is LinearComplex)
                {
                foreach (LinearElement element in (geometry as LinearComplex).GetSubLinearElements ())
                    {
                    Helpers.ConstructPlanGeometry (element, result);
                    }
                }
            else if (null != geometry as ProfiledElement)
                {
                List<DPoint3d> vertices = GetPlanerizedVertices (geometry as ProfiledElement);
                // Collinear vertices are removed first, so straight runs do not feed the circle
                // fitting.
                List<DPoint3d> newVertices = Geometry.Helper.RemoveColinearPoints2D (vertices.ToArray (), ComparisonHelpers.DISTANCE_TOLERANCE);
                if (0 < newVertices.Count)
                    {
                    List<DPoint3d> lineStringPoints = new List<DPoint3d> ();
                    for (int i = 0; i < newVertices.Count; i++)
                        {
                        // Each vertex is queued for the current line string before checking
                        // whether an arc starts at it, so an arc's first point also ends the line
                        // string before it.
                        lineStringPoints.Add (newVertices[i]);
                        // Counts how many vertices from i onward sit on the circle through
                        // vertices i, i+1 and i+2.
                        int arcLength = Helpers.ComputeNumberOfPointsInSameArc (
                            newVertices, i, ComparisonHelpers.DISTANCE_TOLERANCE);

                        // Runs of four to nine points that return to their own start are not
                        // turned into arcs. The full-circle branch below is therefore reached only
                        // by closed runs of ten or more points.
                        if (3 < arcLength && 10 > arcLength)
                            {
                            int pointAt1 = i, pointAt2 = (i + arcLength) - 1;
                            DPoint3d p3 = newVertices[pointAt2];

                            if (newVertices[pointAt1].IsWithinToleranceXY
                                (p3, ComparisonHelpers.DISTANCE_TOLERANCE))
                                {
                                // do not process the same 3 points for circular arc
                                // if the pointAt1 and pointAt2 are the same point.
                                arcLength = 0;
                                }
                            }

                        // only create an arc for more than 3 points.
                        if (3 < arcLength)
                            {
                            // pointAt2 is the run's last vertex and pointAt3 its middle one; for i
                            // = 5 and a run of 7 they are 11 and 8.
                            int pointAt1 = i, pointAt2 = (i + arcLength) - 1;
                            int pointAt3 = (pointAt1 + pointAt2) / 2;
                            // Flushes the queued line string, which ends at the arc start, before
                            // the arc is added, so the pieces stay in order.
                            Helpers.AddLineString (result, lineStringPoints);
                            DPoint3d p3 = newVertices[pointAt2];
                            CircularArc created;

                            if (newVertices[pointAt1].IsWithinToleranceXY
                                (p3, ComparisonHelpers.DISTANCE_TOLERANCE))
                                {
                                // For a closed run, the circle is fitted through the start, the
                                // middle vertex and the vertex a quarter of the way through the
                                // run. It is then replaced by a full 2π arc with the same centre,
                                // radius and start direction.
                                int stationAt4 = (pointAt1 + pointAt3) / 2;

                                created = CircularArc.Create3 (
                                    newVertices[pointAt1],
                                    newVertices[pointAt3],
                                    newVertices[stationAt4]);

                                created = CircularArc.Create1 (
                                    created.CenterPoint,
                                    created.Radius,
                                    created.StartDirection,
                                    2 * Math.PI);
                                }
                            else
                                {
                                // Open run: the arc is fitted through the start, end and middle
                                // vertices, in the same argument order as the fitting in
                                // ComputeNumberOfPointsInSameArc.
                                created = CircularArc.Create3 (
                                    newVertices[pointAt1],
                                    newVertices[pointAt2],
                                    newVertices[pointAt3]);
                                }

                            result.Add (created);

                            // The for-increment brings i to pointAt2, so the arc's end vertex
                            // starts the next queued line string.
                            i = pointAt2 - 1;
                            }
                        } // for

                    // Flushes the tail; fewer than two queued points produce nothing.
                    Helpers.AddLineString (result, lineStringPoints);
                    } // if there are more points
                } // if ProfiledElement
            } // ConstructPlanGeometry

        /// <summary>
        /// Vertices for plan work. Line-string vertices have Z set to zero; other profiled elements
        /// are stroked at their end points, and their coordinates are taken as returned.
        /// </summary>
        private static List<DPoint3d> GetPlanerizedVertices (ProfiledElement element)
            {
            List<DPoint3d> vertices = new List<DPoint3d> ();
            if (element is LineString3d)
                {
                LineString3d lineString = element as LineString3d;
                for (int i = 0; i < lineString.VerticesCount; i++)
                    {
                    DPoint3d vertex = lineString.Vertex (i);
                    vertex.Z = 0.0;
                    vertices.Add (vertex);
                    }
                }
            else
                {
                foreach (LinearPoint point in element.StrokeByEndPoints ())
                    {
                    vertices.Add (point.Coordinates);
                    }
                }
            return vertices;
            } // GetPlanerizedVertices

        /// <summary>
        /// Counts consecutive points lying on one circle, starting at index. A reference arc is
        /// fitted through points index, index+1 and index+2. A three-point window then slides
        /// forward one point at a time, and each window whose centre and radius agree with the
        /// reference within tolerance adds one point; the first mismatch stops the count. Fewer
        /// than three points from index returns 0. Example: six points on one circle starting at 0
        /// test the windows at 1, 2 and 3; all match, so the count is 6.
        /// </summary>
        private static int ComputeNumberOfPointsInSameArc (List<DPoint3d> points, int index, double tolerance)
            {
            const int MIN_BOUNDARY = 3; // try to grab no less than these points for arc.

            if (index < (points.Count - (MIN_BOUNDARY - 1)))
                {
                int numPointsInArc = MIN_BOUNDARY;
                CircularArc currentArc = CircularArc.Create3 (
                    points[index], points[index + MIN_BOUNDARY - 1], points[index + 1]);

                for (int i = index + 1; i < points.Count - (MIN_BOUNDARY - 1); i++)
                    {
                    CircularArc arc = CircularArc.Create3 (points[i], points[i + (MIN_BOUNDARY - 1)], points[i + 1]);
                    DPoint2d c1 = new DPoint2d (currentArc.CenterPoint.X, currentArc.CenterPoint.Y);
                    DPoint2d c2 = new DPoint2d (arc.CenterPoint.X, arc.CenterPoint.Y);
                    // Centres are compared in XY only, and radii as plain numbers with the same
                    // tolerance.
                    if (c1.IsWithinTolerance (c2, tolerance) &&
                        BCUtil.EqualDouble (currentArc.Radius, arc.Radius, tolerance))
                        {
                        numPointsInArc++;
                        }
                    else
                        {
                        break;
                        }
                    }
                return numPointsInArc;
                }
            return 0;
            } // ComputeNumberOfPointsInSameArc

        /// <summary>
        /// Emits the queued points as one Line for two points, or as a LineString for more. The
        /// queue is cleared in every case, so a lone point is discarded.
        /// </summary>
        private static void AddLineString (List<LinearElement> linearElementList, List<DPoint3d> points)
            {
            if (2 == points.Count)
                linearElementList.Add (new Line (points[0], points[1]));
            else if (2 < points.Count)
                linearElementList.Add (new LineString (points.ToArray ()));
            points.Clear ();
            } // AddLineString

        /// <summary>
        /// Use projected plan and apply the 3D profile using horizontal station values.
        /// </summary>
        /// <param name="referenceLinearEntity3d">The reference linear entity3d.</param>
        /// <param name="referenceLinearEntity2d">The reference linear entity2d.</param>
        /// <returns></returns>
        public static ProfileElement ConstructProfileFrom3d (LinearEntity3d referenceLinearEntity3d, LinearEntity2dInPlan referenceLinearEntity2d)
            {
            // Builds one ProfileComplex by mapping the 3D element onto the 2D plan entity's
            // stationing. If nothing is collected, the result is null.
            List<ProfileElement> profileElementList = new List<ProfileElement> ();
            Helpers.ConstructProfileGeometry (referenceLinearEntity3d.BaseGeometry, referenceLinearEntity2d.BaseGeometry, profileElementList);
            if (profileElementList.Count > 0)
                {
                ProfileComplex complex = new ProfileComplex (profileElementList.ToArray ());
                return complex;
                }
            return null;
            } // ConstructProfileFrom3d

        /// <summary>
        /// Appends profile pieces for one 3D element, measured along the plan geometry. A compound
        /// element contributes a clone of its own profile, shifted along X to where its plan start
        /// projects on the plan. Complexes recurse. Other profiled elements become a profile line
        /// string whose X is the chord distance of each vertex's projected station and whose Y is
        /// the vertex elevation.
        /// </summary>
        private static void ConstructProfileGeometry (LinearElement geometry3d, LinearElement planGeometry2d, List<ProfileElement> result)
            {
            CompoundElement compound = geometry3d as CompoundElement;
            if (null != compound)
                {
                // The shift is the chord distance of the compound's plan start on the full plan,
                // which moves the compound's local profile stations into the plan's stationing.
                LinearPoint fp = planGeometry2d.ProjectPointOnPerpendicular (compound.PlanDefinition.StartPoint.Coordinates);
                result.Add ((compound.ProfileDefinition.Clone () as ProfileElement).GetShiftedProfileAlongX (fp.ChordDistance));
                }
            else if (geometry3d is ILinearComplex)
                {
                foreach (LinearElement element in (geometry3d as ILinearComplex).GetSubLinearElements ())
                    {
                    ConstructProfileGeometry (element, planGeometry2d, result);
                    }
                }
            else if (null != geometry3d as ProfiledElement)
                {
                List<DPoint3d> vertices = GetVertices (geometry3d as ProfiledElement);
                Double tolerance = ComparisonHelpers.DISTANCE_TOLERANCE;

                // Captured before collinear removal replaces the list. isLate marks a vertex loop
                // whose last vertex returns to the first in XY.
                DPoint3d last = vertices[vertices.Count - 1]; //capture for checking later
                bool isLate = vertices[0].IsWithinToleranceXY(last, tolerance); // capture for special case

                vertices = RemoveColinearPoints3D (vertices.ToArray (), tolerance);
                if (1 < vertices.Count)
                    {
                    // Starts below ordinary stations, so the first vertex is not taken as a
                    // backward step unless its station is below -10.
                    Double checkDistance = -10.0;
                    List<DPoint3d> newStrokes = new List<DPoint3d>();
                    foreach (DPoint3d point in vertices)
                        {
                        Double dist = planGeometry2d.ProjectPointOnPerpendicular(point).DistanceAlong;
                        if (isLate)
                            {
                            // Special cases for late match points where station wraps back to start
                            // and work from start to finish
                            if (dist < checkDistance && point.Equals(last))
                                dist = planGeometry2d.Length;
                            // Remembers this vertex's station so the next one can be tested for a
                            // backward jump. The last vertex, compared by exact equality with the
                            // captured point, moves to the full plan length when its station falls
                            // back.
                            checkDistance = dist;
                            }
                        // On a closed plan, a vertex at exactly station 0 also gets a twin at the
                        // full length, and one at exactly the full length gets a twin at 0, so the
                        // profile reaches both ends. The twin's X is the raw station, not a chord
                        // distance. The tests are exact, so a station off by rounding gets no
                        // twin.
                        if (planGeometry2d.IsClosed)
                            {
                            // for closed elements, do not miss points at the start or end
                            if (dist == Convert.ToDouble(0.0) || dist == Convert.ToDouble(planGeometry2d.Length))
                                newStrokes.Add(dist == Convert.ToDouble(0.0) ? new DPoint3d(planGeometry2d.Length, point.Z, 0.0) : new DPoint3d(0.0, point.Z, 0.0));
                            }
                        // Profile-space point: X is the chord distance for the station, Y is the
                        // elevation and Z is zero.
                        DPoint3d locatedPoint3d = new DPoint3d (
                            planGeometry2d.GetChordDistanceFromDistanceAlong (dist), point.Z, 0.0);

                        newStrokes.Add (locatedPoint3d);
                        }
                    if (1 < newStrokes.Count)
                        {
                        // Wrapped or duplicated stations arrive out of order, so the strokes are
                        // sorted by X before the second collinear pass.
                        if (isLate || planGeometry2d.IsClosed)
                            newStrokes.Sort(new ProfilePointComparer());
                        // The second pass also folds away twins that are collinear with their
                        // neighbours.
                        newStrokes = RemoveColinearPoints3D(newStrokes.ToArray(), tolerance);
                        }
                    if (1 < newStrokes.Count)
                        {
                        // A null line string from Create1 is skipped rather than added.
                        ProfileLineString profile = ProfileLineString.Create1 (newStrokes.ToArray ());
                        if (null != profile)
                            {
                            result.Add (profile);
                            }
                        }
                    } // if more than one vertex.
                } // if ProfiledElement
            } // ConstructProfileGeometry

        /// <summary>
        /// Same as GetPlanerizedVertices, but keeps each vertex's Z, which ConstructProfileGeometry
        /// needs for the elevations.
        /// </summary>
        private static List<DPoint3d> GetVertices (ProfiledElement element)
            {
            List<DPoint3d> vertices = new List<DPoint3d> ();
            if (element is LineString3d)
                {
                LineString3d lineString = element as LineString3d;
                for (int i = 0; i < lineString.VerticesCount; i++)
                    {
                    DPoint3d vertex = lineString.Vertex (i);
                    vertices.Add (vertex);
                    }
                }
            else
                {
                foreach (LinearPoint point in element.StrokeByEndPoints ())
                    {
                    vertices.Add (point.Coordinates);
                    }
                }
            return vertices;
            } // GetVertices

        /// <summary>
        /// Removes interior points that are collinear with the last kept point and the following
        /// input point. The first point is kept, and so is the last when there are two or more. The
        /// test is the cross product of the vectors from the candidate to those two points; any
        /// component above tolerance keeps the candidate. Because the product grows with segment
        /// length, the tolerance acts as an area rather than a distance, and comparing against the
        /// last kept point lets slow drift build up until it exceeds tolerance. Example: kept
        /// (0,0,0), candidate (10,0,0) and next (20,0.001,0) give (0,0,-0.01), which keeps the
        /// candidate for a tolerance of 0.001.
        /// </summary>
        private static List<DPoint3d> RemoveColinearPoints3D (DPoint3d[] points, double tolerance)
            {
            List<DPoint3d> refinedVertices = new List<DPoint3d> ();

            if (points.Length != 0)
                refinedVertices.Add (points[0]);

            for (int i = 1; i < points.Length - 1; ++i)
                {
                DVector3d a = new DVector3d (
                    (refinedVertices[refinedVertices.Count - 1].X - points[i].X),
                    (refinedVertices[refinedVertices.Count - 1].Y - points[i].Y),
                    (refinedVertices[refinedVertices.Count - 1].Z - points[i].Z));

                DVector3d b = new DVector3d
                    ((points[i + 1].X - points[i].X), (points[i + 1].Y - points[i].Y), (points[i + 1].Z - points[i].Z));

                DVector3d c = a.CrossProduct (b);
                if ((Math.Abs (c.X) > tolerance) || (Math.Abs (c.Y) > tolerance) || (Math.Abs (c.Z) > tolerance))
                    {
                    refinedVertices.Add (points[i]);
                    }
                }
            //Add last point if it exists
            if ( points.Length > 1 )
                refinedVertices.Add( points[points.Length - 1] );

            return refinedVertices;
            } // RemoveColinearPoints3D
        #endregion

        /// <summary>
        /// Collinearity in XY only: the absolute 2D cross product of the two consecutive arms is
        /// compared with the tolerance. As in RemoveColinearPoints3D, the threshold therefore
        /// scales with arm length. Z is ignored.
        /// </summary>
        private static bool ArePointsColinear (DPoint3d point1, DPoint3d point2, DPoint3d point3, double tolerance)
            {
            DPoint3d arm1 = DPoint3d.Zero;
            arm1.X = point2.X - point1.X;
            arm1.Y = point2.Y - point1.Y;

            DPoint3d arm2 = DPoint3d.Zero;
            arm2.X = point3.X - point2.X;
            arm2.Y = point3.Y - point2.Y;

            double crossProduct = Math.Abs ((arm1.X * arm2.Y) - (arm1.Y * arm2.X));
            return crossProduct <= tolerance;
            } // ArePointsColinear

        /// <summary>
        /// Bearing from point1 to point2, measured from +Y toward +X as Atan2(dx, dy), in the range
        /// [0, 2π). Equal X is handled first: the result is π when heading toward lower Y and 0
        /// otherwise, which includes coincident points. Negative Atan2 results (dx &lt; 0) get 2π
        /// added; for example, (0,0) to (-1,1) gives -π/4 + 2π = 7π/4.
        /// </summary>
        private static double ComputeAzimuth (DPoint3d point1, DPoint3d point2)
            {
            if ( point1.X == point2.X )
                {
                return ((point2.Y < point1.Y) ? Math.PI : 0);
                }

            double result = Math.Atan2 ((point2.X - point1.X), (point2.Y - point1.Y));
            return point2.X <= point1.X ? result + 2 * Math.PI : result;
            } // ComputeAzimuth


        /// <summary>
        /// Slope as rise over run; a zero run returns 0 instead of dividing. Example: (100, 10) to
        /// (300, 14) gives 4 / 200 = 0.02.
        /// </summary>
        private static double ComputeGrade (DPoint3d point1, DPoint3d point2)
            {
            if( 0.0 == (point2.X - point1.X) )
                {
                return 0.0;
                }
            return (point2.Y - point1.Y) / (point2.X - point1.X);
            } // ComputeGrade

        /// <summary>
        /// Plane distance in XY; Z does not contribute.
        /// </summary>
        private static double ComputeHypotenuse (DPoint3d point1, DPoint3d point2)
            {
            return Math.Sqrt (Math.Pow (point1.X - point2.X, 2.0) + Math.Pow (point1.Y - point2.Y, 2.0));
            } // ComputeHypotenuse

        /// <summary>
        /// Interior angles of a triangle from its three side lengths. Side 3 is laid down as the
        /// base, and the foot of the apex on it is located from each end by the law of cosines. The
        /// heights from both ends are averaged, and each base angle is recovered with Asin,
        /// switched to its obtuse value when the foot falls outside the base. angle1 lies between
        /// sides 2 and 3, angle2 between sides 1 and 3, and angle3 between sides 1 and 2. Example:
        /// sides 3, 4 and 5 give x1 = 1.8, x2 = 3.2, height 2.4, angle1 ≈ 0.6435, angle2 ≈ 0.9273
        /// and angle3 = π/2.
        /// </summary>
        private static bool ComputeInteriorAngles (double length1, double length2, double length3,
            out double angle1, out double angle2, out double angle3)
            {
            angle1 = 0.0;
            angle2 = 0.0;
            angle3 = 0.0;

            // A zero or negative side gives false, with all three angles left at zero.
            if ((0.0 >= length1) || (0.0 >= length2) || (0.0 >= length3))
                return false;

            if ((length1 + length2 < length3) && (length2 + length3 < length1) && (length1 + length3 < length2))
                return false;

            double x1 = (Math.Pow (length1, 2.0) - Math.Pow (length2, 2.0) + Math.Pow (length3, 2.0)) / (2.0 * length3);
            double x2 = (Math.Pow (length2, 2.0) - Math.Pow (length1, 2.0) + Math.Pow (length3, 2.0)) / (2.0 * length3);
            double y1 = Math.Sqrt (Math.Abs (Math.Pow (length1, 2.0) - Math.Pow (x1, 2.0)));
            double y2 = Math.Sqrt (Math.Abs (Math.Pow (length2, 2.0) - Math.Pow (x2, 2.0)));
            // In exact arithmetic the two heights are equal; averaging blends their rounding.
            double bothY = (y1 + y2) / 2.0;

            double sine2 = 0.0;
            // A ratio pushed above 1 by rounding would make Asin return NaN, so that angle stays 0
            // instead.
            if( Math.Abs ((bothY / length2)) <= 1 )
                {
                sine2 = Math.Asin (bothY / length2);
                }
            double sine1 = 0.0;
            if( Math.Abs ((bothY / length1)) <= 1 )
                {
                sine1 = Math.Asin (bothY / length1);
                }
            angle1 = 0 <= x2 ? sine2 : Math.PI - sine2;
            angle2 = 0 <= x1 ? sine1 : Math.PI - sine1;
            angle3 = Math.PI - angle1 - angle2;
            return true;
            } // ComputeInteriorAngles

        /// <summary>
        /// Calculates the intersection of on line (Line1contains point1 and point2) with another line (Line2 contains
        /// 3 and point4). This function provides a highly accurate locator, even on planes that would cause a strict
        /// intersect calculation to fail.
        /// </summary>
        /// <param name="point1">Line 1 point 1</param>
        /// <param name="point2">Line 1 point 2.</param>
        /// <param name="point3">Point 3, only this and point 4 are required for Line 2.</param>
        /// <param name="point4">Point 4, only this and point 3 are required for Line 2.</param>
        /// <returns></returns>
        private static DPoint3d? ComputeLineLineIntersection (DPoint3d point1, DPoint3d point2,
            DPoint3d point3, DPoint3d point4)
            {
            // The result starts at the origin with Z zero, and only X and Y are ever set, so it
            // lies in the XY plane. When an end of one segment exactly equals an end of the other,
            // that shared point is returned without solving.
            DPoint3d foundPoint = DPoint3d.Zero;

            if ((point3.X == point1.X) && (point3.Y == point1.Y))
                {
                foundPoint.X = point3.X;
                foundPoint.Y = point3.Y;
                }
            else if ((point3.X == point2.X) && (point3.Y == point2.Y))
                {
                foundPoint.X = point3.X;
                foundPoint.Y = point3.Y;
                }
            else if ((point4.X == point1.X) && (point4.Y == point1.Y))
                {
                foundPoint.X = point4.X;
                foundPoint.Y = point4.Y;
                }
            else if ((point4.X == point2.X) && (point4.Y == point2.Y))
                {
                foundPoint.X = point4.X;
                foundPoint.Y = point4.Y;
                }
            else
                {
                // Each line is put in implicit form, A·x + B·y + C = 0. Despite its name, deltaX
                // is the determinant A1·B2 - A2·B1.
                double A1 = point2.Y - point1.Y;
                double B1 = -(point2.X - point1.X);
                double C1 = -(point1.Y * B1) - (point1.X * A1);

                double A2 = point4.Y - point3.Y;
                double B2 = -(point4.X - point3.X);
                double C2 = -(point3.Y * B2) - (point3.X * A2);

                double deltaX = ((A1 * B2) - (A2 * B1));
                // Parallel or nearly parallel lines return null. The threshold is absolute, so
                // with long construction lines (10000 units) the determinant is large and only
                // extremely small angles fail.
                if (0.000001 >= Math.Abs(deltaX))
                    {
                    return null;
                    }
                // A vertical or horizontal line fixes that coordinate exactly rather than by
                // division. Example: (0,0)-(10,10) against (0,10)-(10,0) gives A1 = 10, B1 = -10,
                // C1 = 0, A2 = -10, B2 = -10 and C2 = 100, a determinant of -200, and the point
                // (5, 5).
                if (point1.X == point2.X)
                    {
                    foundPoint.X = point1.X;
                    }
                else if (point3.X == point4.X)
                    {
                    foundPoint.X = point3.X;
                    }
                else
                    {
                    foundPoint.X = ((B1 * C2) - (B2 * C1)) / deltaX;
                    }

                if (point1.Y == point2.Y)
                    {
                    foundPoint.Y = point1.Y;
                    }
                else if (point3.Y == point4.Y)
                    {
                    foundPoint.Y = point3.Y;
                    }
                else
                    {
                    foundPoint.Y = ((C1 * A2) - (C2 * A1)) / deltaX;
                    }
                }
            return foundPoint;
            } // ComputeLineLineIntersection


        /// <summary>
        /// Computes the line line intersection.
        /// </summary>
        /// <param name="point1">The point1.</param>
        /// <param name="direction1">The direction1.</param>
        /// <param name="point2">The point2.</param>
        /// <param name="direction2">The direction2.</param>
        /// <returns></returns>
        private static DPoint3d? ComputeLineLineIntersection (
            DPoint3d point1, double direction1, DPoint3d point2, double direction2)
            {
            // Each line is given as a start point and an azimuth in the ComputeAzimuth convention
            // (X from Sin, Y from Cos). A second point 10000 units along each direction turns it
            // into two points for the point overload. The algebra treats both as infinite lines,
            // so the intersection can fall behind either start.
            DPoint3d tempPoint01 = DPoint3d.Zero;
            tempPoint01.X = point1.X + ELEMENT_EXTENSION_DISTANCE_IN_SECTION * Math.Sin (direction1);
            tempPoint01.Y = point1.Y + ELEMENT_EXTENSION_DISTANCE_IN_SECTION * Math.Cos (direction1);

            DPoint3d tempPoint02 = DPoint3d.Zero;
            tempPoint02.X = point2.X + ELEMENT_EXTENSION_DISTANCE_IN_SECTION * Math.Sin (direction2);
            tempPoint02.Y = point2.Y + ELEMENT_EXTENSION_DISTANCE_IN_SECTION * Math.Cos (direction2);

            DPoint3d? foundPoint = ComputeLineLineIntersection (point1, tempPoint01, point2, tempPoint02);

            return foundPoint;
            } // ComputeLineLineIntersection


        /// <summary>
        /// Computes the pc, cc, and pt from vertice points.
        /// </summary>
        /// <param name="point1">The point1.</param>
        /// <param name="point2">The point2.</param>
        /// <param name="point3">The point3.</param>
        /// <param name="radius">The radius.</param>
        /// <param name="pc">The pc.</param>
        /// <param name="cc">The cc.</param>
        /// <param name="pt">The pt.</param>
        /// <returns></returns>
        private static bool ComputePcCcPtFromPis (DPoint3d point1, DPoint3d point2, DPoint3d point3,
            double radius, out DPoint3d pc, out DPoint3d cc, out DPoint3d pt)
            {
            // Computes the circular curve between two tangents meeting at point2. The tangent
            // length T = |R|·tan(|Δ|/2) is measured back from the PI along the incoming azimuth
            // for the PC, and forward along the outgoing azimuth for the PT. The centre lies |R|
            // from the PC at ±90° to the incoming azimuth, with the side chosen by the sign of the
            // deflection. Example: tangents turning 90° at a PI at (0, 0), reached from the south
            // and leaving eastward, with R = 50, give T = 50, PC (0, -50) and PT (50, 0).
            pc = DPoint3d.Zero;
            cc = DPoint3d.Zero;
            pt = DPoint3d.Zero;

            double azimuth1 = ComputeAzimuth (point1, point2);
            double azimuth2 = ComputeAzimuth (point2, point3);

            double hypoteneuse1 = ComputeHypotenuse (point1, point2);
            double hypoteneuse2 = ComputeHypotenuse (point2, point3);

            double delFl;
            double delAl;
            double delAr;

            ComputePointsToAngles (point1, point2, point3, out delFl, out delAl, out delAr);

            // A zero deflection has no curve; it returns false with all three points at the
            // origin.
            if (0.0 != delFl)
                {
                int orientation = delFl < 0.0 ? -1 : 1;
                double tang = ComputeTangentFromRadiusDelta (radius, delFl);
                pc.X = point2.X - (tang * Math.Sin (azimuth1));
                pc.Y = point2.Y - (tang * Math.Cos (azimuth1));
                // Z is interpolated along each tangent by the fraction T over that leg's plane
                // length. The centre takes the PI's Z.
                pc.Z = point2.Z - ((tang / hypoteneuse1) * (point2.Z - point1.Z));
                cc.X = pc.X + Math.Abs (radius) * Math.Sin (azimuth1 + orientation * Math.PI / 2.0);
                cc.Y = pc.Y + Math.Abs (radius) * Math.Cos (azimuth1 + orientation * Math.PI / 2.0);
                cc.Z = point2.Z;
                pt.X = point2.X + (tang * Math.Sin (azimuth2));
                pt.Y = point2.Y + (tang * Math.Cos (azimuth2));
                pt.Z = point2.Z + ((tang / hypoteneuse2) * (point3.Z - point2.Z));
                return true;
                }
            return false;
            } // ComputePcCcPtFromPis

        /// <summary>
        /// Computes the points to angles.
        /// </summary>
        /// <param name="bs">The bs.</param>
        /// <param name="oc">The oc.</param>
        /// <param name="fs">The fs.</param>
        /// <param name="dfl">The dfl.</param>
        /// <param name="al">The al.</param>
        /// <param name="ar">The ar.</param>
        private static void ComputePointsToAngles (DPoint3d bs, DPoint3d oc, DPoint3d fs,
            out double dfl, out double al, out double ar)
            {
            // Computes the deflection at oc between the back tangent (bs to oc) and the forward
            // tangent (oc to fs), plus the angles on either side of it: al = π - dfl and ar = π +
            // dfl. Coincident neighbouring points, and points collinear within a 2D cross product
            // of 5e-5, give zero. When the backsight and foresight coincide, the line doubles back
            // and dfl is π.
            double azimuth1 = ComputeAzimuth (bs, oc);
            double azimuth2 = ComputeAzimuth (oc, fs);

            if (ComparisonHelpers.PointsNearEqual (bs, oc))
                {
                dfl = 0.0;
                }
            else if (ComparisonHelpers.PointsNearEqual (oc, fs))
                {
                dfl = 0.0;
                }
            else if (ComparisonHelpers.PointsNearEqual (bs, fs))
                {
                dfl = Math.PI;
                }
            else if (ArePointsColinear (bs, oc, fs, 5e-05)) // colinear
                {
                dfl = 0.0;
                }
            else
                {
                // A SideOfLine2d result of -1 gives a negative deflection; any other result gives
                // a positive one. Azimuth differences are wrapped by adding 2π. For example,
                // azimuths 0 and π/2 without a -1 result give dfl = π/2, al = π/2 and ar = 3π/2.
                if( -1 == BCMath.SideOfLine2d (bs.X, bs.Y, oc.X, oc.Y, fs.X, fs.Y) ) // right side
                    dfl = -(azimuth1 > azimuth2 ? azimuth1 - azimuth2 : azimuth1 - azimuth2 + Math.PI * 2.0);
                else
                    dfl = azimuth1 < azimuth2 ? azimuth2 - azimuth1 : azimuth2 - azimuth1 + Math.PI * 2.0;
                }
            ar = Math.PI + dfl;
            al = Math.PI - dfl;
            } // ComputePointsToAngles

        /// <summary>
        /// Computes the radius from length of tangent and delta angle.
        /// </summary>
        /// <param name="tangent">The tangent.</param>
        /// <param name="delta">The delta.</param>
        /// <returns></returns>
        public static double ComputeRadiusFromTangentDelta (double tangent, double delta)
            {
            // Inverse of the tangent formula: R = |T| / tan(|Δ|/2), with zero deflection giving 0.
            // Example: T = 100.33 and Δ = 0.2 rad give about 1000.
            if (0.0 >= Math.Abs (delta))
                return 0.0;
            return Math.Abs (tangent) / Math.Tan (0.5 * Math.Abs (delta));
            } // ComputeRadiusFromTangentDelta

        /// <summary>
        /// Computes the tangent from radius and delta angle.
        /// </summary>
        /// <param name="radius">The radius.</param>
        /// <param name="delta">The delta.</param>
        /// <returns></returns>
        public static double ComputeTangentFromRadiusDelta (double radius, double delta)
            {
            // T = |R|·tan(|Δ|/2). Deflections of π or more return -1, where the tangent of the
            // half-angle would reach or pass its pole. Example: R = 1000 and Δ = 0.2 rad give
            // 1000·tan(0.1) ≈ 100.33.
            if (Math.Abs (delta) >= Math.PI)
                return -1.0;
            return Math.Abs (radius) * Math.Tan (0.5 * Math.Abs (delta));
            } // ComputeTangentFromRadiusDelta

        /// <summary>
        /// Determines whether a point is to left or right side of a given line.
        /// </summary>
        /// <param name="point1">The point1.</param>
        /// <param name="point2">The point2.</param>
        /// <param name="point3">The point3.</param>
        /// <returns>
        ///   <c>true</c> if [is left or right] [the specified point1]; otherwise, <c>false</c>.
        /// </returns>
        private static bool IsLeftOrRight (DPoint3d point1, DPoint3d point2, DPoint3d point3)
            {
            //since we are looking at this in the context of a bearing at 0 degrees
            //this works
            double meat = (point1.X * point2.Y) + (point2.X * point3.Y) + (point3.X * point1.Y) -
                (point1.Y * point2.X) - (point2.Y * point3.X) - (point3.Y * point1.X);

            // meat is twice the signed area of the triangle (the shoelace determinant). A
            // non-negative value, which includes collinear points, returns true. Example: (0,0),
            // (1,0) and (0,1) give 1, so the result is true.
            if (0.0 > meat)
                return false;
            else
                return true;
            } // IsLeftOrRight

        #region Public_Methods

        /// <summary>
        /// Locates the coordinates of a point by angle resection.
        /// </summary>
        /// <param name="point1">The point1.</param>
        /// <param name="point2">The point2.</param>
        /// <param name="point3">The point3.</param>
        /// <param name="angle1">The angle1.</param>
        /// <param name="angle2">The angle2.</param>
        public static DPoint3d? LocatePointByAngleResection (DPoint3d point1, DPoint3d point2, DPoint3d point3,
            double angle1, double angle2)
            {
            // Resection: finds the unknown point from which point1-point2 and point2-point3 were
            // observed under the given angles. Returns null when both angles are zero or when any
            // side between the known points is zero.
            if ((angle1 == 0.0) && (angle2 == 0.0))
                {
                return null;
                }

            double side12 = ComputeHypotenuse (point1, point2);
            double side23 = ComputeHypotenuse (point2, point3);
            double side13 = ComputeHypotenuse (point1, point3);

            if (0.0 >= side12 || 0.0 >= side23 || 0.0 >= side13)
                {
                return null;
                }

            double interiorAngle1 = 0.0;
            double interiorAngle2 = 0.0;
            double interiorAngle3 = 0.0;
            // ComputeInteriorAngles puts angle3 between side12 and side23, which is the angle at
            // point2. It is replaced by its reflex value when IsLeftOrRight is true, and set to π
            // when the sides do not form a triangle.
            bool isTriangulatable = ComputeInteriorAngles (side12, side23, side13,
                out interiorAngle1, out interiorAngle2, out interiorAngle3);

            if (!isTriangulatable)
                {
                interiorAngle3 = Math.PI;
                }
            else
                {
                if (Helpers.IsLeftOrRight (point1, point2, point3))
                    {
                    interiorAngle3 = (2.0 * Math.PI) - interiorAngle3;
                    }
                }

            // The three known points and the unknown point form a quadrilateral whose angles sum
            // to 2π, so apexAngle is half the sum of the two unknown angles at point1 and point3.
            // lineLength13 and minLineLength13 hold angles, not lengths; they split that half-sum
            // into theta1 and theta2.
            double apexAngle = Math.PI - ((angle1 + angle2 + interiorAngle3) / 2.0);
            double lineLength13 = Math.Atan ((side12 * Math.Sin (angle2)) / (side23 * Math.Sin (angle1)));
            double minLineLength13 = Math.Atan (1.0 / Math.Tan (lineLength13 + (Math.PI / 4.0)) * Math.Tan (apexAngle));
            double theta1 = apexAngle + minLineLength13;
            double theta2 = apexAngle - minLineLength13;
            // Two rays are built: one leaves point1, rotated by theta1 from its azimuth toward
            // point2, and one leaves point3, rotated by -theta2 from its azimuth toward point2.
            // Their intersection is the result, or null when they are parallel.
            double azimuth12 = ComputeAzimuth (point1, point2);
            double azimuth32 = ComputeAzimuth (point3, point2);
            double result1 = azimuth12 + theta1;
            double result2 = azimuth32 - theta2;

            return Helpers.ComputeLineLineIntersection (point1, result1, point3, result2);
            } // LocatePointByAngleResection

        /// <summary>
        /// Locates the coordinates of a point by points on curve.
        /// </summary>
        /// <param name="point1">The point1.</param>
        /// <param name="point2">The point2.</param>
        /// <param name="point3">The point3.</param>
        /// <param name="radius">The radius.</param>
        public static DPoint3d? LocatePointByPointsOnCurve (DPoint3d point1, DPoint3d point2, DPoint3d point3,
            out double radius)
            {
            // Finds the circle through three points. radius starts at 0 and stays 0 whenever null
            // is returned. Points that are collinear (2D cross product up to 1e-6) have no circle.
            radius = 0.0;

            if (Helpers.ArePointsColinear (point1, point2, point3, 0.000001))
                {
                return null;
                }

            // Each perpendicular bisector runs through a chord's midpoint along the chord's
            // azimuth plus π/2, and their intersection is the centre. Example: (0,10), (10,0) and
            // (0,-10) give midpoints (5,5) and (5,-5); both bisectors point to (0,0), and the
            // radius magnitude is 10.
            double slope1 = ComputeAzimuth (point1, point2) + Math.PI / 2.0;
            double slope2 = ComputeAzimuth (point2, point3) + Math.PI / 2.0;

            DPoint3d temp1 = DPoint3d.Zero;
            temp1.X = 0.5 * (point1.X + point2.X);
            temp1.Y = 0.5 * (point1.Y + point2.Y);

            DPoint3d temp2 = DPoint3d.Zero;
            temp2.X = 0.5 * (point2.X + point3.X);
            temp2.Y = 0.5 * (point2.Y + point3.Y);

            DPoint3d? circleCenter = ComputeLineLineIntersection (temp1, slope1, temp2, slope2);
            if (!circleCenter.HasValue)
                {
                return null;
                }

            double angle1, angle2, angle3, angle4;
            // With the centre as the vertex, the ar output of each call reflects the direction
            // from the centre to point2 and to point3. The radius is positive when point2's angle
            // is the smaller one and negative otherwise.
            Helpers.ComputePointsToAngles (point1, circleCenter.Value, point2,
                out angle1, out angle2, out angle3);
            Helpers.ComputePointsToAngles (point1, circleCenter.Value, point3,
                out angle1, out angle2, out angle4);

            double x = (angle3 < angle4 ? 1.0 : -1.0);
            radius = x * Math.Abs (Helpers.ComputeHypotenuse (circleCenter.Value, point1));

            return circleCenter;
            } // LocatePointByPointsOnCurve

        /// <summary>
        /// Locates the points by points of intersection.
        /// </summary>
        /// <param name="point1">The point1.</param>
        /// <param name="point2">The point2.</param>
        /// <param name="point3">The point3.</param>
        /// <param name="radius">The radius.</param>
        public static DPoint3d[] LocatePointsByPointsOfIntersection (DPoint3d point1, DPoint3d point2, DPoint3d point3,
            double radius)
            {
            // The result is PC, centre and PT in that order. It is an empty array when the radius
            // is zero, the points are collinear within 1e-6, or the deflection is zero.
            List<DPoint3d> returnPoints = new List<DPoint3d> ();

            if ((0.0 == radius) || Helpers.ArePointsColinear (point1, point2, point3, 0.000001))
                {
                // result is zero length array.
                return returnPoints.ToArray ();
                }

            DPoint3d pc = DPoint3d.Zero;
            DPoint3d cc = DPoint3d.Zero;
            DPoint3d pt = DPoint3d.Zero;
            if (Helpers.ComputePcCcPtFromPis (point1, point2, point3, radius, out pc, out cc, out pt))
                {
                returnPoints.Add (pc);
                returnPoints.Add (cc);
                returnPoints.Add (pt);
                }
            return returnPoints.ToArray ();
            } // LocatePointsByPointsOfIntersection

        /// <summary>
        /// Locates the coordinates of a point utilizing the occupied and backsight coordinates with the
        /// angle and distance from the occupied.
        /// </summary>
        /// <param name="occupied">The occupied.</param>
        /// <param name="backsight">The backsight.</param>
        /// <param name="angle">The angle.</param>
        /// <param name="distance">The distance.</param>
        public static DPoint3d? LocatePointByOccupiedAndBacksight (DPoint3d occupied, DPoint3d backsight,
            double angle, double distance)
            {
            //x = occupied.x + cos(aziumth) * distance
            // note: we've calculated angle as bmAngle - angle
            // note: bmAngle is the same as Azimuth.

            double Y;
            double X;
            // Starts from the XY angle of the occupied-to-backsight vector and subtracts the
            // turned angle to get the direction to the new point; the distance is measured along
            // that direction from occupied. Example: occupied (0,0), backsight (10,0), angle 0 and
            // distance 5 give (5, 0). The result has no elevation and is never null, despite the
            // nullable return type.
            DVector3d dVector = new DVector3d (occupied, backsight);

            Y = Convert.ToDouble (distance * Math.Sin (dVector.AngleXY.Radians - angle));
            X = Convert.ToDouble (distance * Math.Cos (dVector.AngleXY.Radians - angle));

            DPoint3d foundPoint = new DPoint3d (X + occupied.X, Y + occupied.Y);
            return foundPoint;
            } // LocatePointByOccupiedAndBacksight
        #endregion

        /// <summary>
        /// Constructs a LinearComplex from an array of linear elements.
        /// </summary>
        /// <param name="elementList">Elements to construct from.</param>
        /// <returns> <see cref="LinearElement"/> object. </returns>
        public static LinearElement ConstructSolution (params LinearElement[] elementList)
            {
            // Two passes: the first counts the non-null elements so the array is sized exactly,
            // and the second copies them in order. All-null or empty input gives an empty
            // LinearComplex.
            int nonNullCount = 0;
            for (int i = 0; i < elementList.Length; ++i)
                {
                if (null != elementList[i])
                    nonNullCount++;
                }
            int index = 0;
            LinearElement[] array = new LinearElement[nonNullCount];
            for (int i = 0; i < elementList.Length; ++i)
                {
                if (null != elementList[i])
                    array[index++] = elementList[i];
                }
            return new LinearComplex (array);
            } // ConstructSolution

        /// <summary>
        /// Projects a point onto the 2D linear element with at a skew angle.
        /// </summary>
        /// <param name="refElement">The reference element.</param>
        /// <param name="point">The point.</param>
        /// <param name="angle">The angle.</param>
        /// <returns></returns>
        public static LinearPointCollection ProjectPointOnExtendedElementWithSkewAngle (this LinearElement refElement, DPoint3d point, double angle)
            {
            // A circular arc is replaced by the full circle with the same centre, radius and start
            // direction, so a projection can land anywhere on the circle, and the arc path uses
            // skew projection for every angle. Other elements are first extended with
            // ExtendElement. Then an angle within direction tolerance of π/2 uses perpendicular
            // projection, one near 0 uses tangent projection, and any other angle uses skew
            // projection.
            if (refElement is CircularArc)
                {
                CircularArc tempArc = refElement as CircularArc;
                refElement = CircularArc.Create1 (tempArc.CenterPoint, tempArc.Radius, tempArc.StartDirection, 2 * Math.PI);
                return refElement.ProjectPointOnSkewAll (point, angle, 0.0);
                }
            refElement = ExtendElement (refElement);
            if (ComparisonHelpers.DirectionNearEqual (angle, Math.PI / 2.0))
                {
                return refElement.ProjectPointOnPerpendicularAll (point);
                }
            else if (ComparisonHelpers.DirectionNearEqual (angle, 0.0))
                {
                return refElement.ProjectPointOnTangentAll (point);
                }
            return refElement.ProjectPointOnSkewAll (point, angle, 0.0);
            } // ProjectPointOnExtendedElementWithSkewAngle

        /// <summary>
        /// Projects a point onto the 2D linear element with at a skew angle.
        /// </summary>
        /// <param name="refElement">The reference element.</param>
        /// <param name="point">The point.</param>
        /// <param name="angle">The angle.</param>
        /// <returns></returns>
        public static LinearPointCollection ProjectPointOnElementWithSkewAngle (this LinearElement refElement, DPoint3d point, double angle)
            {
            // Same angle dispatch as ProjectPointOnExtendedElementWithSkewAngle, without extending
            // non-arc elements; arcs still become full circles.
            if (refElement is CircularArc)
                {
                CircularArc tempArc = refElement as CircularArc;
                refElement = CircularArc.Create1 (tempArc.CenterPoint, tempArc.Radius, tempArc.StartDirection, 2 * Math.PI);
                return refElement.ProjectPointOnSkewAll (point, angle, 0.0);
                }
            if (ComparisonHelpers.DirectionNearEqual (angle, Math.PI / 2.0))
                {
                return refElement.ProjectPointOnPerpendicularAll (point);
                }
            else if (ComparisonHelpers.DirectionNearEqual (angle, 0.0))
                {
                return refElement.ProjectPointOnTangentAll (point);
                }
            return refElement.ProjectPointOnSkewAll (point, angle, 0.0);
            } // ProjectPointOnElementWithSkewAngle

        /// <summary>
        /// Project from the intercection orthogonal to the point to the orignal element
        /// </summary>
        /// <param name="pnt"> point to project from </param>
        /// <param name="from"> element containing orthogonal projection </param>
        /// <param name="to"> element in which to find the orthogonal projection intercept</param>
        /// <returns> <see cref="LinearPoint"/>. If there are multiple intersections, send back closest to orthoginal projected point
        /// </returns>
        public static LinearPoint ProjectFromPointOrthoToElement (DPoint3d pnt, LinearElement from, LinearElement to)
            {
            // Drops the point perpendicularly onto from. A 1,000,000-unit segment is then built
            // through that foot along from's normal, 500000 each way, and intersected with to. No
            // hit returns the foot on from itself, one hit returns that hit, and several hits
            // return the one nearest the foot in XY.
            LinearPoint result = null;
            LinearPoint ortho = from.ProjectPointOnPerpendicular (pnt);
            Line tent = Line.Create2 (ortho.Coordinates, ortho.TangentDirection - (Math.PI / 2), 500000);
            Line perp = Line.Create2 (ortho.Coordinates, ortho.TangentDirection + (Math.PI / 2), 500000);
            Line temp = new Line (tent.EndPoint.Coordinates, perp.EndPoint.Coordinates);
            LinearIntersectionCollection intercepts = to.Intersect (temp);
            if (0 == intercepts.Count)
                {
                return ortho;
                }
            else if (1 == intercepts.Count)
                {
                return intercepts.Item (0).PointOn1;
                }
            else
                {
                // Starting sentinel for the nearest search. The construction line's half-length of
                // 500000 keeps every hit well inside it.
                double firstnum = 9999999999;
                foreach (LinearIntersection inter in intercepts)
                    {
                    DPoint3d pt1 = inter.PointOn1.Coordinates;
                    DPoint3d pt2 = ortho.Coordinates;

                    if (Math.Abs (pt1.DistanceXY (pt2)) < firstnum)
                        {
                        result = inter.PointOn1;
                        firstnum = Math.Abs (pt1.DistanceXY (pt2));
                        }
                    }
                return result;
                }
            } // ProjectFromPointOrthoToElement

        /// <summary>
        /// Returns the closet intersection to point given the point and intersection collection
        /// </summary>
        /// <param name="lInts"> set of linear intersections to filter </param>
        /// <param name="point"> point to use to determine closest intersection </param>
        /// <returns> return the closest linear intersection to the given point</returns>
        public static LinearIntersection NearestIntersectToPoint (LinearIntersectionCollection lInts, DPoint3d point)
            {
            // An empty collection gives null, and a single hit is returned without measuring.
            // Otherwise the hit whose PointOn1 is nearest the point in XY wins. Hits 1e6 or more
            // away are ignored, so if every hit is that far the result is null.
            if (0 == lInts.Count)
                {
                return null;
                }
            else if (1 == lInts.Count)
                {
                return lInts.Item (0);
                }
            else
                {
                LinearIntersection result = null;
                double dist = ELEMENT_EXTENSION_DISTANCE;
                foreach (LinearIntersection inter in lInts)
                    {
                    DPoint3d pt1 = inter.PointOn1.Coordinates;
                    double calc = BCMath.Distance2d (pt1.X, pt1.Y, point.X, point.Y);
                    if (calc < dist)
                        {
                        dist = calc;
                        result = inter;
                        }
                    }
                return result;
                }
            }// NearestIntersectToPoint

        /// <summary>
        /// Extends the profile parabola.
        /// </summary>
        /// <param name="originalElement">The original element.</param>
        /// <returns></returns>
        public static LinearElement ExtendProfileParabola (LinearElement originalElement)
            {
            // get the extend distance
            ProfileParabola profParabola = originalElement as ProfileParabola;
            // The parabola is rebuilt about its summit with the same coefficient, and both lengths
            // grow by 10000; the left bound is passed as a negative offset. Example: left 80 and
            // right 120 become -10080 and 10120.
            double extension = ELEMENT_EXTENSION_DISTANCE_IN_SECTION;

            // extends the profile parabola a set distance using the same profile
            return new ProfileParabola (
                  profParabola.SummitPoint.Coordinates,
                  profParabola.Coefficient,
                  -profParabola.LeftLength - extension,
                  profParabola.RightLength + extension);
            }// ExtendProfileParabola

        /// <summary>
        /// Extends the Profile Circular Arc.
        /// </summary>
        /// <param name="originalElement">The original element.</param>
        public static LinearElement ExtendProfileCircularArc (LinearElement originalElement)
            {
            // Rebuilds the arc on the same centre and absolute radius, with fixed directions that
            // stay 0.01 rad short of π. A start direction below π gives π - 0.01 to -(π - 0.01);
            // otherwise the directions are π + 0.01 to π - 0.01. The original sweep and end points
            // are not carried over.
            ProfileCircularArc profCircArc = originalElement as ProfileCircularArc;
            double epsilon = 0.01;
            double beginDirect = 0.0;
            double endDirect = 0.0;
            if (profCircArc.StartDirection < Math.PI)
                {
                beginDirect = Math.PI - epsilon;
                endDirect = -(Math.PI - epsilon);
                }
            else
                {
                beginDirect = Math.PI + epsilon;
                endDirect = Math.PI - epsilon;
                }
            originalElement = new ProfileCircularArc (profCircArc.CenterPoint,
                Math.Abs (profCircArc.Radius), beginDirect, endDirect);
            if (null == originalElement)
                return null;

            return originalElement;
            }// ExtendProfileCircularArc

        /// <summary>
        /// Extends the element.
        /// </summary>
        /// <param name="originalElement">The original element.</param>
        public static LinearElement ExtendElement (LinearElement originalElement)
            {
            // Closed elements are returned as they are. Profile parabolas, profile arcs and
            // profile complexes have their own extenders. Every other element is extended by 1e6
            // at both ends.
            if (originalElement is ILinearClosed)
                return originalElement;

            if (originalElement is ProfileParabola)
                return Helpers.ExtendProfileParabola (originalElement);

            if (originalElement is ProfileCircularArc)
                return Helpers.ExtendProfileCircularArc (originalElement);

            if (originalElement is ProfileComplex)
                {
                // A profile complex is stretched 10000 stations at each end by vertical
                // projection. The end is extended first, then the start of that already-extended
                // result.
                DPoint3d newStart = originalElement.StartPoint.Coordinates;
                DPoint3d newEnd = originalElement.EndPoint.Coordinates;
                newStart.X -= Helpers.ELEMENT_EXTENSION_DISTANCE_IN_SECTION;
                newEnd.X += Helpers.ELEMENT_EXTENSION_DISTANCE_IN_SECTION;
                originalElement = (originalElement as ProfileElement).ExtendOrTrimEndByPointByVerticalProjection (newEnd);
                return (originalElement as ProfileElement).ExtendOrTrimBeginByPointByVerticalProjection (newStart);
                }

            double start = ELEMENT_EXTENSION_DISTANCE;
            double end = ELEMENT_EXTENSION_DISTANCE;

            return ExtendElement (originalElement, ref start, ref end);
            } // ExtendElement

        /// <summary>
        /// Extends the element.
        /// </summary>
        /// <param name="originalElement">The original element.</param>
        /// <param name="startExtend">The start extend.</param>
        /// <param name="endExtend">The end extend.</param>
        public static LinearElement ExtendElement (LinearElement originalElement, ref double startExtend, ref double endExtend)
            {
            // Delegates to the library extender, passing both distances by reference.
            return LinearElement.ExtendElement (originalElement, ref startExtend, ref endExtend);
            }

        /// <summary>
        /// Parameter Offset.
        /// </summary>
        private class ParameterOffset
            {
            /// <summary>The Parameter.</summary>
            public double Parameter;

            /// <summary>The Offset.</summary>
            public double Offset;
            } // end class ParameterOffset

        /// <summary>
        /// Gets a parameter on extended circular arc.
        /// </summary>
        /// <param name="extendedElement">The extended element.</param>
        /// <param name="toPoint">To point.</param>
        /// <param name="beginningOfElement">if set to <c>true</c> [beginning of element].</param>
        /// <param name="projPoint">The proj point.</param>
        private static ParameterOffset GetParameterOnExtendedCircularArc (CircularArc extendedElement, DPoint3d toPoint,
            bool beginningOfElement, LinearPoint projPoint)
            {
            // Searches for the point on the rest of the circle. The arc is lengthened by 2πR minus
            // its length so that it spans a full circumference, toPoint is projected onto it, and
            // the parameter is expressed relative to the original arc. Example: R = 100 and a
            // length of 157.08 give an extension of 628.32 - 157.08 = 471.24. trimRadius holds
            // that length, not a radius.
            const double fullCircle = (2 * Math.PI);

            ParameterOffset offset = new ParameterOffset ();

            double trimRadius = (fullCircle * (extendedElement.Radius) - extendedElement.Length);

            CircularArc newCirc = extendedElement.ExtendOrTrimEnd (trimRadius) as CircularArc;

            LinearPoint newArcProj = newCirc.ProjectPointOnPerpendicular (toPoint);

            if( beginningOfElement )
                {
                // At the beginning, a projection that fell before the original start (negative
                // parameter or negative extension distance) is measured backward from the full
                // circle's end; otherwise the parameter beyond the original end is taken. In both
                // cases the original projection's parameter is added afterwards, and Offset
                // records how far toPoint lies from the circle.
                if (0 > projPoint.Parameter || 0 > projPoint.DistanceOnExtension)
                    {
                    offset.Parameter = - (newCirc.ParameterDifference - newArcProj.Parameter);
                    }
                else
                    {
                    offset.Parameter = newArcProj.Parameter - extendedElement.ParameterDifference;
                    }
                }
            else
                {
                offset.Parameter = newArcProj.Parameter - extendedElement.ParameterDifference;
                }

            offset.Offset = newArcProj.Offset;
            offset.Parameter += projPoint.Parameter;

            return offset;
            } // GetParameterOnExtendedCircularArc

        /// <summary>
        /// Gets the extend or trim parameter.
        /// </summary>
        /// <param name="baseElement">The base element.</param>
        /// <param name="toPoint">To point.</param>
        public static double GetExtendOrTrimParameter (LinearElement baseElement, DPoint3d toPoint)
            {
            // Finds the parameter at which to extend or trim baseElement so that it reaches
            // toPoint. A projection onto the element itself returns its parameter plus the
            // distance on extension. Off the element, the beginning and end candidates start from
            // the plain projection. An arc, or a complex with an arc in the first or last
            // position, replaces them with positions found around the full circle. The candidate
            // with the smaller absolute offset wins, and ties go to the end.
            double result = 0.0;
            LinearPoint projectedPoint = baseElement.ProjectPointOnPerpendicular (toPoint);

            //already on element, return the parameter.
            if (!projectedPoint.IsOnExtension)
                {
                result = projectedPoint.Parameter + projectedPoint.DistanceOnExtension;
                }
            else
                {
                CircularArc arc = baseElement as CircularArc;
                ParameterOffset offset = new ParameterOffset ();
                offset.Parameter = projectedPoint.Parameter + projectedPoint.DistanceOnExtension;
                offset.Offset = projectedPoint.OffsetOnExtension;

                ParameterOffset offsetEnd = new ParameterOffset ();
                offsetEnd.Parameter = projectedPoint.Parameter + projectedPoint.DistanceOnExtension;
                offsetEnd.Offset = projectedPoint.OffsetOnExtension;

                if (null != arc)
                    {
                    offset = GetParameterOnExtendedCircularArc (arc, toPoint, true, projectedPoint);
                    offsetEnd = GetParameterOnExtendedCircularArc (arc, toPoint, false, projectedPoint);
                    }
                else if (baseElement is LinearComplex)
                    {
                    LinearElement[] subElements = (baseElement as LinearComplex).GetSubLinearElements ();
                    // Only the first sub-element can supply the beginning candidate, and only the
                    // last can supply the end candidate.
                    arc = subElements[0] as CircularArc;
                    if (null != arc)
                        offset = GetParameterOnExtendedCircularArc (arc, toPoint, true, projectedPoint);
                    arc = subElements[subElements.Length - 1] as CircularArc;
                    if (null != arc)
                        offsetEnd = GetParameterOnExtendedCircularArc (arc, toPoint, false, projectedPoint);
                    }

                if (Math.Abs (offset.Offset) < Math.Abs (offsetEnd.Offset))
                    {
                    result = offset.Parameter;
                    }
                else
                    {
                    result = offsetEnd.Parameter;
                    }
                }

            return result;
            } // GetExtendOrTrimParameter

        /// <summary>
        /// Note the LTL constructors are somewhat assymetric in regards
        /// to their input tolerances.  Not an error.
        /// </summary>
        /// <param name="complexConstruct"></param>
        /// <param name="method"></param>
        /// <param name="sector"></param>
        /// <param name="thruPoint"></param>
        /// <returns></returns>
        public static LinearElement CalculateTLCLTThroughPointSolution (IFilletConstructor complexConstruct,
            FilletMethod method, TransitionSector sector, DPoint3d thruPoint)
            {
            // NoSolution selects the overload without a sector. The loop flag is true only for
            // FilletMethod.Loop.
            if (TransitionSector.NoSolution == sector)
                return complexConstruct.GetThroughPointSolution (method == FilletMethod.Loop, thruPoint);
            else
                return complexConstruct.GetThroughPointSolution (method == FilletMethod.Loop, sector, thruPoint);
            } // CalculateTLCLTThroughPointSolution

        public static LinearElement CalculateSCurveFormArcToArc (BaseTransitionLink backTransitionLink,
            CircularArc offsetBackElement, BaseTransitionLink aheadTransitionLink, CircularArc offsetAheadElement,
            double spiralRatio, double intermediateElementLength, LTLFromCurveToCurveConstructor.FloatingElement floatingElement,
            Int32 iSol)
            {
            // A missing arc on either side gives null before any constructor is made. The
            // transition links are cast to TransitionLink, so other link types arrive as null. The
            // solution index is cast to SolutionSelection, and a result that is not a
            // LinearComplex becomes null.
            if (null == offsetAheadElement || null == offsetBackElement)
                {
                return null;
                }
            LTLFromCurveToCurveConstructor ltlc = new LTLFromCurveToCurveConstructor (offsetBackElement, offsetAheadElement)
            {
            BackTransitionLink = backTransitionLink as TransitionLink,
            AheadTransitionLink = aheadTransitionLink as TransitionLink,
            FloatingElem = floatingElement,
            SpiralRatio = spiralRatio,
            TangentLength = intermediateElementLength
            };
            return ltlc.GetSolution ((SolutionSelection)iSol) as LinearComplex;
            } // CalculateSCurveFormArcToArc

        public static LinearElement CalculateCCurveFormArcToArc (BaseTransitionLink backTransitionLink,
            CircularArc offsetBackElement, BaseTransitionLink aheadTransitionLink, CircularArc offsetAheadElement,
            double spiralRatio, double commonRadius, double intermediateElementLength,
            LCLFromCurveToCurveConstructor.FloatingElement floatingElement, int iSol)
            {
            if (null == offsetAheadElement || null == offsetBackElement)
                {
                return null;
                }
            // Same setup as the S-curve, plus the common radius and the length of the intermediate
            // curve.
            LCLFromCurveToCurveConstructor lclc = new LCLFromCurveToCurveConstructor (offsetBackElement, offsetAheadElement);
            lclc.BackTransitionLink = backTransitionLink as TransitionLink;
            lclc.AheadTransitionLink = aheadTransitionLink as TransitionLink;
            lclc.FloatingElem = floatingElement;
            lclc.TransitionRatio = spiralRatio;
            lclc.CurveLength = intermediateElementLength;
            lclc.Radius = commonRadius;
            lclc.CurveLength = intermediateElementLength;

            return lclc.GetSolution ((SolutionSelection)iSol) as LinearComplex;
            } // CalculateCCurveFormArcToArc

        internal static LinearElement SingleArcInComplex (LinearElement tgtElement)
            {
            // Returns the lone arc of a complex whose single direct sub-element is a circular arc.
            // Nested complexes are not searched, and anything else is returned unchanged.
            LinearComplex lc = tgtElement as LinearComplex;
            if (null == lc)
                return tgtElement;
            LinearElement[] les = lc.GetSubLinearElements ();
            if (1 == les.Length && les[0] is CircularArc)
                return les[0];
            return tgtElement;
            }

        public static bool IsDependent (GeometricEntity thisEntity, GeometricEntity otherEntity)
            {
            // Each top-level query gets its own visited map, so earlier queries do not affect it.
            Dictionary<GeometricEntity, Object> visitedEntities = new Dictionary<GeometricEntity, object> ();
            return IsDependent (thisEntity, otherEntity, visitedEntities);
            } // IsDependent

        ////--------------------------------------------------------------------------------------
        /// <summary>
        /// Returns true when the linear entity may be trimmed.
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="linearEntity"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        public static Boolean IsElementTrimmable (IObjectTracker objectSpace, LinearEntity2d linearEntity)
            {
            // A missing tracker puts no restriction on trimming. Read-only or native entities may
            // not be trimmed.
            if (null == objectSpace)
                return true;
            if (objectSpace.IsReadOnly (linearEntity) || objectSpace.IsNative (linearEntity))
                return false;
            return true;
            } // IsElementTrimmable

        ////--------------------------------------------------------------------------------------
        /// <summary>
        /// Returns whether a linear element is usually created with
        /// element based rule
        /// </summary>
        /// <param name="element"></param>
        /// <returns>
        /// </returns>
        /// <remarks></remarks>
        public static bool IsElementBasedRule (LinearEntity2dInPlan element)
            {
            // The tests run in order, and the first decisive one wins. No horizontal rule gives
            // false, and a TransitionRule gives true. A start-and-end reference rule gives false
            // even if it also derives from one of the later types. Back-element, variable-offset
            // and back-and-ahead rules give true, and anything else gives false.
            BaseLinElemHorizontalRule rule = (element.GeometricRule as BaseLinElemHorizontalRule);
            if ((null == rule))
                {
                return false;
                }

            if ((null != (rule as TransitionRule)))
                {
                return true;
                }

            if ((null != (rule as BaseStartAndEndLinElemRefHorizontalRule)))
                {
                return false;
                }

            if ((rule as BackElementRule) != null)
                {
                return true;
                }

            if ((null != (rule as LinElemToLinElemVariableOffsetRule)))
                {
                return true;
                }
            else if ((null != (rule as BackAndAheadElementsRule)))
                {
                return true;
                }
            else
                {
                return false;
                }
            } // IsElementBasedRule

        /// <summary>
        /// Recursively appends the leaves of a linear complex to the shared list in order, skipping
        /// nulls. A non-complex element is appended as it is.
        /// </summary>
        private static void UnnestInternalComplex (ArrayList elements, LinearElement element)
            {
            if (element is LinearComplex)
                {
                foreach (LinearElement subElement in (element as LinearComplex).GetSubLinearElements ())
                    {
                    if (null == subElement)
                        continue;
                    if (subElement is LinearComplex)
                        {
                        UnnestInternalComplex (elements, subElement);
                        }
                    else
                        elements.Add (subElement);
                    }
                }
            else
                {
                elements.Add (element);
                }
            } // UnnestInternalComplex

        /// <summary>
        /// Profile counterpart of the linear unnesting helper, with the same depth-first order and
        /// the same skipping of nulls.
        /// </summary>
        private static void UnnestInternalComplex (ArrayList elements, ProfileElement element)
            {
            if (element is ProfileComplex)
                {
                foreach (ProfileElement subElement in (element as ProfileComplex).GetSubProfileElements ())
                    {
                    if (null == subElement)
                        continue;
                    if (subElement is ProfileComplex)
                        {
                        UnnestInternalComplex (elements, subElement);
                        }
                    else
                        elements.Add (subElement);
                    }
                }
            else
                {
                elements.Add (element);
                }
            } // UnnestInternalComplex

        /// <summary>
        /// Depth-first search for otherEntity among the entities this entity depends on. Each
        /// entity is marked visited on entry, so cycles stop and each entity is examined at most
        /// once per query. The search follows the entities referenced by each geometric rule
        /// affecting this entity. It then repeats the query with interval entities replaced by
        /// their base entities.
        /// </summary>
        private static bool IsDependent (GeometricEntity thisEntity, GeometricEntity otherEntity,
            Dictionary<GeometricEntity, Object> visitedEntities)
            {
            if (visitedEntities.ContainsKey (thisEntity))
                return false;

            visitedEntities.Add (thisEntity, null);
            // Tested after marking, so an entity counts as depending on itself.
            if (thisEntity == otherEntity)
                {
                return true;
                }
            foreach (IRule rule in thisEntity.AllAffectingRules)
                {
                BaseGeometricRule geometricRule = rule as BaseGeometricRule;
                if (null != geometricRule)
                    {
                    foreach (GeometricEntity entity in geometricRule.ReferencedGeometricEntities)
                        {
                        if (entity == otherEntity)
                            return true;
                        if (IsDependent (entity, otherEntity, visitedEntities))
                            return true;
                        }
                    }
                }

            LinearEntity2d thisLinEntity = thisEntity as LinearEntity2d;
            if (null != thisLinEntity)
                thisLinEntity = thisLinEntity.BaseLinearEntity2d;

            LinearEntity2d otherLinEntity = otherEntity as LinearEntity2d;
            if (null != otherLinEntity)
                otherLinEntity = otherLinEntity.BaseLinearEntity2d;

            // The query is repeated on the bases only when at least one side has a base entity; an
            // entity without a base stands in for itself.
            if ((null != thisLinEntity) || (null != otherLinEntity))
                return Helpers.IsDependent (thisLinEntity != null ? thisLinEntity : thisEntity,
                                            otherLinEntity != null ? otherLinEntity : otherEntity,
                                            visitedEntities);

            return false;
            } // IsDependent

        /// <summary>
        /// The elements join cleanly when the first ends where the second starts and their tangents
        /// there are near-equal under the point comparison.
        /// </summary>
        private static bool IsColinearAndCoincident (LinearElement element1, LinearElement element2)
            {
            return
                ComparisonHelpers.PointsNearEqual (element1.EndPoint.Coordinates, element2.StartPoint.Coordinates) &&
                ComparisonHelpers.PointsNearEqual (element1.EndPoint.Tangent, element2.StartPoint.Tangent);
            } // IsColinearAndCoincident

        /// <summary>
        /// Trims the specified to be trimmed element.
        /// This is a heuristic calculation to trim an element which has already had a large variable rule applied
        /// to the original plan but the existing (start) and future (end) endpoints may not be properly
        /// required to line up with the original element.
        /// </summary>
        /// <param name="toBeTrimmedElement">The element to be trimmed.</param>
        /// <param name="referenceElement">The reference element.</param>
        /// <param name="startDistance">The start distance.</param>
        /// <param name="endDistance">The end distance.</param>
        /// <returns></returns>
        public static LinearElement TrimElementByReferenceElementLimits (LinearElement toBeTrimmedElement,
            LinearElement referenceElement, double startDistance, double endDistance)
            {
            // Cuts an element down to the stretch between two stations of a reference element.
            // Equal distances return the input object untouched.
            if( ComparisonHelpers.DistancesNearEqual (startDistance, endDistance) )
                {
                return toBeTrimmedElement;
                }

            // A closed arc is first turned into a complex by ReplaceClosedArcWithComplex, so it
            // can be intersected and trimmed like an open element.
            LinearElement tempLinElem = toBeTrimmedElement is CircularArc ? (toBeTrimmedElement as CircularArc).ReplaceClosedArcWithComplex (false) : toBeTrimmedElement;

            // A line normal to the reference at each station is intersected with the element, and
            // the PointOn2 of the hit nearest the station point is kept. Without hits, the
            // element's own start or end is used.
            LinearPoint startPoint = referenceElement.GetPointAtDistanceOffset (startDistance, 0.0);
            Line backLine = Line.Create4 (startPoint.Coordinates, startPoint.TangentDirection + (Math.PI / 2));
            LinearIntersectionCollection startIntersections = backLine.Intersect (tempLinElem);

            if (startIntersections.Count > 0)
                {
                startPoint = startIntersections.GetNearest (startPoint.Coordinates).PointOn2;
                }
            else
                {
                //should never get here since this line is the same as the reference line.
                startPoint = tempLinElem.StartPoint;
                }

            LinearPoint endPoint = referenceElement.GetPointAtDistanceOffset (endDistance, 0.0);
            Line aheadLine = Line.Create4 (endPoint.Coordinates, endPoint.TangentDirection + (Math.PI / 2));
            LinearIntersectionCollection endIntersections = aheadLine.Intersect (tempLinElem);

            if (endIntersections.Count > 0)
                {
                endPoint = endIntersections.GetNearest (endPoint.Coordinates).PointOn2;
                }
            else
                {
                //should never get here since this line is the same as the reference line.
                endPoint = tempLinElem.EndPoint;
                }

            //Unfortunately in closed perimeters, due to the nature of circular arcs points intersect on the periphery of a
            //calculation, may return negative values where they should actually return positive values, this forces the
            //closed point to the right location
            if (ComparisonHelpers.PointsNearEqual (tempLinElem.EndPoint.Coordinates, endPoint.Coordinates) &&
                tempLinElem.IsClosed)
                {
                endPoint = tempLinElem.EndPoint;
                }

            // Stations may map in reverse parameter order, so start and end are swapped to keep
            // the start first.
            if (endPoint.Parameter < startPoint.Parameter)
                {
                LinearPoint temp = startPoint;
                startPoint = endPoint;
                endPoint = temp;
                }

            // The end is changed by the signed parameter difference to the current end, then the
            // start by the negated start parameter. Example: parameters 0 to 200 with hits at 30
            // and 150 pass -50 for the end and -30 for the start.
            if (endPoint.Parameter > 0)
                {
                tempLinElem = tempLinElem.ExtendOrTrimEndByParameter (endPoint.Parameter - tempLinElem.ParameterDifference);
                }

            if (startPoint.Parameter < tempLinElem.ParameterDifference)
                {
                tempLinElem = tempLinElem.ExtendOrTrimBeginByParameter (-startPoint.Parameter);
                }

            return tempLinElem;
            } // TrimElementByReferenceElementLimits

        public static List<CivilObject> GetCivilObjectsContaining(GeometricEntity entity)
        {
            // Looks up plan-space entities only. It scans the containing model's component set and
            // returns every civil object that reports holding the entity, which may be none.
            List<CivilObject> objectList = new List<CivilObject>();
            GeometricSpace geometricSpace = entity.GeometricSpace;
            if (entity.GeometricSpace is PlanSpace && geometricSpace.GeometricModel != null &&
                geometricSpace.GeometricModel.GeometricComponentNameSet != null)
            {
                foreach (GeometricComponent comp in geometricSpace.GeometricModel.GeometricComponentNameSet)
                {
                    if (comp is CivilObject)
                    {
                        var civilObject = comp as CivilObject;
                        if (civilObject.EntityExists(entity))
                            objectList.Add(civilObject);
                    }
                } // for all the civil objects
            }
            return objectList;
        }

        public static List<CivilCell> GetCivilCellContaining(GeometricEntity entity)
        {
            // Scans all components for civil cells whose internal entities include this exact
            // entity object. A cell is added once for each time the entity appears in its internal
            // list. A null entity, space or model gives an empty list.
            List<CivilCell> cellList = new List<CivilCell>();
            if (null != entity && entity.GeometricSpace != null && entity.GeometricSpace.GeometricModel != null)
            {
                foreach (GeometricComponent comp in entity.GeometricSpace.GeometricModel.GeometricComponentNameSet)
                {
                    if (comp is CivilCell)
                    {
                        var cell = comp as CivilCell;
                        IEnumerable<GeometricEntity> internalEntities = cell.GetInternalEntities();
                        foreach (GeometricEntity internalEntity in internalEntities)
                        {
                            if (entity == internalEntity)
                                cellList.Add(cell);
                        }
                    }
                }
            }
            return cellList;
        }

        /// <summary>
        /// Writes the message to standard output only; it is neither logged nor passed to the
        /// notification manager.
        /// </summary>
        public static void ShowItemTypeMessage(string message)
            {
            // write to console:
            Console.WriteLine(message);

            return;
            } // ShowItemTypeMessage

        /// <summary>
        /// Helper method to generate a status that is independent of LOCKED mode.
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="applicationId"></param>
        /// <param name="errorType"></param>
        /// <param name="errorTag"></param>
        /// <param name="objectName"></param>
        /// <param name="shortMessage"></param>
        /// <param name="longMessage"></param>
        /// <param name="spriteLocation"></param>
        /// <returns></returns>
        public static ObjectStatus AddGeometricObjectStatusInPlanSpace (CivilModel civilModel, String applicationId,
            ObjectStatusCategory.ObjectStatusCategoryType errorType, UInt32 errorTag, String objectName, String shortMessage,
            String longMessage, DPoint3d spriteLocation)
            {
            // creates a new instance of an object status for the referenced class.
            GeometricModel geometricModel = civilModel.GetDataSetModel<GeometricModel> ();
            // The category comes from the model's own errors, information or warnings collection.
            // An unmatched type leaves it null, which throws. The status is built on the geometric
            // model's plan space and returned.
            ObjectStatusCategory errorCategory = null;

            switch (errorType)
                {
                case ObjectStatusCategory.ObjectStatusCategoryType.Error:
                    errorCategory = geometricModel.CivilModel.ErrorsCategory;
                    break;

                case ObjectStatusCategory.ObjectStatusCategoryType.Information:
                    errorCategory = geometricModel.CivilModel.InformationCategory;
                    break;

                case ObjectStatusCategory.ObjectStatusCategoryType.Warning:
                    errorCategory = geometricModel.CivilModel.WarningsCategory;
                    break;
                }

            if (null == errorCategory)
                {
                throw new Exception ("Unknown ObjectStatusCategory type.");
                }
            return new GeometricObjectStatus (errorCategory, applicationId, objectName, shortMessage, longMessage, spriteLocation, geometricModel.PlanSpace);
            } // AddGeometricObjectStatusInPlanSpace

        /// <summary>
        /// Determines whether the specified element1 is same curve set.
        /// </summary>
        /// <param name="element1">The element1.</param>
        /// <param name="element2">The element2.</param>
        /// <returns>
        ///   <c>true</c> if the specified element1 is same curve set; otherwise, <c>false</c>.
        /// </returns>
        public static Boolean IsSameCurveSet (LinearElement element1, LinearElement element2)
            {
            // True when both elements are circular arcs or spirals, in any combination, that turn
            // the same way and meet end to start with matching tangents. Turning the same way
            // means equal signs of sweep angle, so a zero sweep matches only another zero sweep.
            // Example: an arc sweeping +0.3 followed tangentially by a spiral sweeping +0.05 is
            // one set, but an arc of +0.3 followed by one of -0.2 is not.
            if (null != element1 && null != element2)
                {
                if (element1 is CircularArc)
                    {
                    CircularArc arc1 = element1 as CircularArc;
                    if (element2 is CircularArc)
                        {
                        CircularArc arc2 = element2 as CircularArc;
                        if (0 == Math.Sign (arc1.SweepAngle) - Math.Sign (arc2.SweepAngle) &&
                            Helpers.IsColinearAndCoincident(element1, element2))
                            return true;
                        }
                    else if (element2 is Spiral)
                        {
                        Spiral spiral2 = element2 as Spiral;
                        if (0 == Math.Sign (arc1.SweepAngle) - Math.Sign (spiral2.SweepAngle) &&
                            Helpers.IsColinearAndCoincident(element1, element2))
                            return true;
                        }
                    }
                else if (element1 is Spiral)
                    {
                    Spiral spiral1 = element1 as Spiral;
                    if (element2 is CircularArc)
                        {
                        CircularArc arc2 = element2 as CircularArc;
                        if (0 == Math.Sign (spiral1.SweepAngle) - Math.Sign (arc2.SweepAngle) &&
                            Helpers.IsColinearAndCoincident(element1, element2))
                            return true;
                        }
                    else if (element2 is Spiral)
                        {
                        Spiral spiral2 = element2 as Spiral;
                        if (0 == Math.Sign (spiral1.SweepAngle) - Math.Sign (spiral2.SweepAngle) &&
                            Helpers.IsColinearAndCoincident(element1, element2))
                            return true;
                        }
                    }
                }
            return false;
            } // IsSameCurveSet

        public static ArrayList GetSortedProfileElementList (LinearEntity planElement)
            {
            // Returns the names of every profile in the plan entity's long section, sorted with
            // the default string comparison. A non-plan entity, or one without a long section,
            // yields an empty list.
            ArrayList profileItemsList = new ArrayList ();

            LinearEntity2dInPlan planEntity = planElement as LinearEntity2dInPlan;
            if (null != planEntity && null != planEntity.LongSectionSpace)
                {
                foreach (GeometricEntity profileEntity in planEntity.LongSectionSpace.ProfileEntityNameSet)
                    {
                    // all profiles have names since they will be related to localized tags for how they have been set in plan.
                    profileItemsList.Add (profileEntity.Name);
                    }
                }

            profileItemsList.Sort ();
            return profileItemsList;
            } // GetSortedProfileElementList

        private static Boolean HasGaps (this ProfileElement profile, Double startDistance, Double endDistance)
            {
            // Looks for breaks between consecutive nested sub-profiles. A break counts when one
            // piece's end and the next piece's start differ and the break overlaps, in X, the open
            // range between the two distances. Non-complex input has no gaps. Example: a break
            // from 40 to 42 counts for the range 0 to 100 but not for 42 to 100, because the
            // comparisons are strict.
            ProfileComplex complexEntity = profile as ProfileComplex;
            if (null != complexEntity)
                {
                ProfileElement[] profileArray = complexEntity.GetNestedSubProfileElements ();
                Int32 count = profileArray.GetLength (0);

                if (1 < count)
                    {
                    for (Int32 i = 0; i < count - 1; ++i)
                        {
                        DPoint3d startPoint = profileArray[i].EndPoint.Coordinates;
                        DPoint3d endPoint = profileArray[i + 1].StartPoint.Coordinates;

                        if (!ComparisonHelpers.PointsNearEqual (startPoint, endPoint))
                            {
                            // start localEndPoint are within element range, thus we have a
                            // gap that needs adjusted
                            if (startPoint.X < endDistance && endPoint.X > startDistance)
                                {
                                return true;
                                }
                            }
                        }
                    }
                }
            return false;
            } // HasGaps

        public class StartEnd
            {
            /// <summary>
            /// Start is the X of the end of the piece before the gap, and End is the X of the start
            /// of the piece after it.
            /// </summary>
            public Double Start;
            public Double End;
            }

        private static List<StartEnd> GetGaps (this ProfileElement profile, Double startDistance, Double endDistance)
            {
            List<StartEnd> returnGaps = new List<StartEnd> ();
            ProfileComplex complexEntity = profile as ProfileComplex;
            // Uses HasGaps as a gate. A non-complex profile casts to null, which HasGaps rejects,
            // so the complex is dereferenced only when it exists. Gaps are collected in
            // sub-element order using the same test.
            if (HasGaps (complexEntity, startDistance, endDistance))
            {
                ProfileElement[] profileArray = complexEntity.GetNestedSubProfileElements();
                int count = profileArray.GetLength(0);

                if (1 < count)
                {
                    for (Int32 i = 0; i < count - 1; ++i)
                    {
                        DPoint3d startPoint = profileArray[i].EndPoint.Coordinates;
                        DPoint3d endPoint = profileArray[i + 1].StartPoint.Coordinates;

                        if (!ComparisonHelpers.PointsNearEqual(startPoint, endPoint))
                        {
                            // start localEndPoint are within element range, thus we have a
                            // gap that needs adjusted
                            if (startPoint.X < endDistance && endPoint.X > startDistance)
                            {
                                StartEnd oneEnd = new StartEnd();
                                oneEnd.Start = startPoint.X;
                                oneEnd.End = endPoint.X;
                                returnGaps.Add(oneEnd);
                            }
                        }
                    } // for i=0 to count
                } // if count > 1
            }
            return returnGaps;
            } // GetGaps(ProfileElement

        private static LineString3d GetCleanLineString (DPoint3d[] pts)
            {
            // Rebuilds the string from the Vertices2d of an intermediate line string. If the first
            // construction fails, the result is null.
            LineString3d processedString = LineString3d.Create1 (pts);
            if (null != processedString)
                {
                return LineString3d.Create1 (processedString.Vertices2d);
                }
            return null;
            } // GetCleanLineString

        private static ClosedLineString3d GetCleanClosedLineString (DPoint3d[] pts)
            {
            LineString3d processedString = LineString3d.Create1 (pts);
            // Closed variant, built from the same intermediate Vertices2d.
            if (null != processedString)
                return new ClosedLineString3d (processedString.Vertices2d);
            return null;
            } // GetCleanClosedLineString

        internal static List<LinearElement> GetLinestringsWithGaps (ProfileElement profile, LinearPointCollection allPoints)
            {
            // The range of interest runs from the first point's distance along to the last
            // point's.
            Double startDistance = allPoints.Item (0).DistanceAlong;
            Double endDistance = allPoints.Item(allPoints.Count - 1).DistanceAlong;

            // create a line string to match the profile.
            List<LinearElement> returnList = new List<LinearElement> ();

            // With gaps, the points are split into one piece per gap plus one: before the first
            // gap, between consecutive gaps, and after the last gap. Each piece copies all the
            // points and narrows the copy's range, and pieces with fewer than two points are
            // dropped. Example: points over 0 to 100 with gaps at 30-32 and 70-75 give the ranges
            // 0-30, 32-70 and 75-100. HasGaps and GetGaps apply the same test, so at least one gap
            // exists here.
            if (HasGaps (profile, startDistance, endDistance))
                {
                // we will end up with a lot of unneeded lines due to where gaps start and end.
                List<StartEnd> gapElements = GetGaps (profile, startDistance, endDistance);

                // do each index for the number of gaps + 1 -- we need a length line for that last x-section.
                for (Int32 i = 0; i < gapElements.Count + 1; ++i)
                    {
                    LinearPointCollection newPoints = new LinearPointCollection (allPoints);
                    newPoints.SetRangeByDistances (startDistance, endDistance);
                    // A bound outside the range leaves the copy at the full range set just above.
                    if (0 == i)
                        {
                        if (gapElements[i].Start > startDistance && gapElements[i].Start < endDistance)
                            {
                            newPoints.SetRangeByDistances (startDistance, gapElements[i].Start);
                            }
                        }
                    else if (i < gapElements.Count)
                        {
                        // there are cases where new lines must be created to end_a instead of start-end_a.
                        // both of the conditions above must be met, otherwise the line can end up with no points
                        // (which makes it useless).
                        if (gapElements[i].Start > startDistance && gapElements[i].Start < endDistance &&
                            gapElements[i - 1].End > startDistance && gapElements[i - 1].End < endDistance)
                            {
                            newPoints.SetRangeByDistances (gapElements[i - 1].End, gapElements[i].Start);
                            }
                        }
                    else if (i == gapElements.Count)
                        {
                        // we only get here if we've got gaps, otherwise we've already got the element we are
                        // trying to create.
                        if (gapElements[i - 1].End > startDistance && gapElements[gapElements.Count - 1].End < endDistance)
                            {
                            newPoints.SetRangeByDistances (gapElements[gapElements.Count - 1].End, endDistance);
                            }
                        else
                            {
                            // A last gap ending outside the range leaves a zero-length range at
                            // the end distance, which survives only if it still holds two points.
                            newPoints.SetRangeByDistances (endDistance, endDistance);
                            }
                        }

                    if (2 <= newPoints.Count)
                        {
                        LineString3d newLineString = GetCleanLineString(newPoints.GetVertices());
                        if (null != newLineString)
                            {
                            returnList.Add (newLineString);
                            }
                        }
                    }
                }
            else if (1 < allPoints.Count)
                {
                DPoint3d[] pts = allPoints.GetVertices();
                // Without gaps, more than two points whose first and last meet in XY within the
                // point tolerance make a closed line string; otherwise an open one is made. Fewer
                // than two points yield an empty list.
                if ((2 < pts.GetLength (0)) && (pts[0].IsWithinToleranceXY (pts[pts.GetLength (0) - 1], Helpers.DefaultPointToPointTolerance)))
                    {
                    ClosedLineString3d closeString = GetCleanClosedLineString (pts);
                    if (null != closeString)
                        returnList.Add (closeString);
                    }
                else
                    {
                    LineString3d newLineString = GetCleanLineString (pts);
                    if (null != newLineString)
                        returnList.Add (newLineString);
                    }
                }

            return returnList;
            } // GetLinestringsWithGaps

        /// <summary>
        /// Gets the best intersection point between two elements.
        /// Used when projecting an intersection point based on perpendicular projection.
        /// </summary>
        /// <param name="element1">The element1.</param>
        /// <param name="element2">The element2.</param>
        /// <returns></returns>
        public static DPoint3d BestProjectedIntersectionPoint (LinearElement element1, LinearElement element2)
            {
            // Starts as the undefined point and is returned unchanged when no projection lands on
            // either element.
            DPoint3d pointOnLine = Geometry.Helper.UndefinedPoint;
            // Projects element2's end points onto element1. When both land on element1, the one
            // with the smaller absolute offset is returned at once. When only the start lands, it
            // is kept, but the reverse projection still runs and may replace it. When the start
            // falls on the extension, element1's side is skipped, even if the end lands.
            LinearPoint linearPoint0 = element1.ProjectPointOnPerpendicular (element2.StartPoint.Coordinates);
            LinearPoint linearPoint1 = element1.ProjectPointOnPerpendicular (element2.EndPoint.Coordinates);

            if (!linearPoint0.IsOnExtension)
                {
                if (!linearPoint1.IsOnExtension)
                    {
                    if (Math.Abs (linearPoint0.Offset) < Math.Abs (linearPoint1.Offset))
                        {
                        pointOnLine = linearPoint0.Coordinates;
                        }
                    else
                        {
                        pointOnLine = linearPoint1.Coordinates;
                        }
                    }
                else
                    {
                    pointOnLine = linearPoint0.Coordinates;
                    }

                if (!linearPoint1.IsOnExtension)
                    {
                    return pointOnLine;
                    }
                }

            // Reverse test, projecting element1's end points onto element2 under the same rules.
            // The last chosen point, or the undefined point, is returned.
            LinearPoint linearPoint2 = element2.ProjectPointOnPerpendicular (element1.StartPoint.Coordinates);
            LinearPoint linearPoint3 = element2.ProjectPointOnPerpendicular (element1.EndPoint.Coordinates);
            if (!linearPoint2.IsOnExtension)
                {
                if (!linearPoint3.IsOnExtension)
                    {
                    if (Math.Abs (linearPoint2.Offset) < Math.Abs (linearPoint3.Offset))
                        {
                        pointOnLine = linearPoint2.Coordinates;
                        }
                    else
                        {
                        pointOnLine = linearPoint3.Coordinates;
                        }
                    }
                else
                    {
                    pointOnLine = linearPoint2.Coordinates;
                    }

                if (!linearPoint3.IsOnExtension)
                    {
                    return pointOnLine;
                    }
                }

            return pointOnLine;
            } // BestProjectedIntersectionPoint

        /// <summary>
        /// Function gets the surface alternate information in the form of a IsAlternate bool and a Corridor* object.
        /// give the DTM Hier it will extract all the linear entitys in the DTM and check them against all the corridors
        /// in the model.  For each Corridor found that has a name match with a linear entity, this surface is an alternate
        /// surface from that corridor.
        /// </summary>
        /// <param name="dtmEntity">DTM Object that to get information about</param>
        /// <param name="alternateSurfaceCorridor">If the given surface is an alternate surface return the corridor that contributes to the surface</param>
        /// <returns>Result indicating if the given surface is an alternate surface</returns>
        public static Boolean IsDTMEntityAlternateSurface (DTMEntity dtmEntity, out Corridor alternateSurfaceCorridor)
            {
            // True only when the rule is element-based and every element resolves to a 3D entity
            // whose parent is one and the same corridor, either directly or through a plan
            // entity's active 3D entity. An element without a corridor, or with a different one,
            // sets breakLoop and clears the result, and later elements are then skipped with
            // continue. No elements also gives false.
            alternateSurfaceCorridor = null;
            DTMEntityByElementsRule rule = dtmEntity.Rule as DTMEntityByElementsRule;
            if (null != rule)
                {
                Boolean breakLoop = false;
                foreach (LinearEntity linEntity in rule.Elements)
                    {
                    // we can break out of this loop if we have been here before and found more than one corridor.
                    if (breakLoop) continue;

                    LinearEntity3d linEntity3d = linEntity as LinearEntity3d;
                    if (null == linEntity3d)
                        {
                        LinearEntity2dInPlan linProfileEntity = linEntity as LinearEntity2dInPlan;
                        if (null != linProfileEntity)
                            linEntity3d = linProfileEntity.ActiveLinearEntity3d;
                        }

                    // Look for corridor. In order to be an alternate surface the corridor must exist.
                    Corridor corridor = null;
                    if (null != linEntity3d)
                        corridor = linEntity3d.ParentComponent as Corridor;

                    // we've got a corridor
                    if (null != corridor)
                        {
                        // there is no currently aquired corridor
                        if (null == alternateSurfaceCorridor)
                            {
                            // save newly aquired corridor
                            alternateSurfaceCorridor = corridor;
                            continue;
                            }
                        else // we have an alternate corridor and the 2 are not the same
                        if (corridor != alternateSurfaceCorridor)
                            {
                            // resolve current method, allow only 1 corridor for more simple naming structure
                            breakLoop = true;
                            }
                        }
                    else
                        {
                        // every element must come from a corridor
                        breakLoop = true;
                        }

                    // if we've aqcuired more than 1 corridor for this surface, restore the found corridor to null
                    if (breakLoop)
                        alternateSurfaceCorridor = null;
                    }
                } // If rule is a DTM entity by rule

            // if we have found a corridor, this surface is an alternate surface.
            if (null != alternateSurfaceCorridor)
                return true;
            return false;
            } // IsDTMEntityAlternateSurface

        public static SortedList<String, LinearEntity3d> GetDTMLinearEntity3dsByName (DTMEntity dtmEntity)
            {
            // Keys are entity names, kept in SortedList order. SortedList.Add throws on a
            // duplicate or null key, so two contributing 3D entities with the same name raise an
            // exception. Plan entities contribute their active 3D entity; elements that resolve to
            // none are left out.
            SortedList<String, LinearEntity3d> linEntities = new SortedList<string, LinearEntity3d> ();
            DTMEntityByElementsRule rule = dtmEntity.Rule as DTMEntityByElementsRule;
            if (null != rule)
                {
                foreach (LinearEntity linEntity in rule.Elements)
                    {
                    LinearEntity3d linEntity3d = linEntity as LinearEntity3d;
                    if (null == linEntity3d)
                        {
                        LinearEntity2dInPlan linProfileEntity = linEntity as LinearEntity2dInPlan;
                        if (null != linProfileEntity)
                            linEntity3d = linProfileEntity.ActiveLinearEntity3d;
                        }
                    if (null != linEntity3d)
                        linEntities.Add (linEntity3d.Name, linEntity3d);
                    }
                } // If rule is a DTM entity by rule
            return linEntities;
            } // GetDTMLinearEntity3dsByName

        /// <summary>
        /// In order to continue to support the concept that we have different modes of operation in UI we need to convert
        /// stationing if necessary.  This is a convenience funtion that grabs the stationing and passes most of the work off
        /// to an overload.
        /// We need to convert to chrod def BEFORE calling this function.
        /// </summary>
        /// <param name="linearComplex"></param>
        /// <param name="absoluteStation"></param>
        /// <returns></returns>
        public static double ConvertToChordDefinition (LinearComplex linearComplex, double absoluteStation)
            {
            // A null complex leaves the station as given. Otherwise the distance along is
            // converted to the chord distance the complex reports.
            if (null == linearComplex)
                {
                return absoluteStation;
                }
            return linearComplex.GetChordDistanceFromDistanceAlong (absoluteStation);
            } // ConvertToChordDefinition

        /// <summary>
        /// In order to continue to support the concept that we have different modes of operation in UI we need to convert
        /// stationing if necessary.  This is a convenience funtion that grabs the stationing and passes most of the work off
        /// to an overload.
        /// We need to convert to chrod def BEFORE calling this function.
        /// </summary>
        /// <param name="entity"></param>
        /// <param name="absoluteStation"></param>
        /// <returns></returns>
        public static double ConvertToChordDefinition (LinearEntity2dInPlan entity, double absoluteStation)
            {
            // A null entity, or an entity without geometry, leaves the station unchanged.
            if (null == entity?.Geometry)
                {
                return absoluteStation;
                }
            return entity.Geometry.GetChordDistanceFromDistanceAlong (absoluteStation);
            } // ConvertToChordDefinition


        /// <summary>
        /// In order to continue to support the concept that we have different modes of operation in UI we need to convert
        /// stationing if necessary.  This is a convenience funtion that grabs the stationing and passes most of the work off
        /// to an overload.
        /// We need to convert to chrod def BEFORE calling this function.
        /// </summary>
        /// <param name="linearElement"></param>
        /// <param name="absoluteStation"></param>
        /// <returns></returns>
        public static double ConvertToChordDefinition (LinearElement linearElement, double absoluteStation)
            {
            // Same pass-through on null as the other overloads.
            if (null == linearElement)
                {
                return absoluteStation;
                }
            return linearElement.GetChordDistanceFromDistanceAlong (absoluteStation);
            } // ConvertToChordDefinition

        /// <summary>
        /// In order to continue to support the concept that we have different modes of operation in UI we need to convert
        /// stationing if necessary.  This is a convenience funtion that grabs the stationing and passes most of the work off
        /// to an overload.
        /// We need to convert to distance along def AFTER calling this function.
        /// </summary>
        /// <param name="linearElement"></param>
        /// <param name="absoluteStation"></param>
        /// <returns></returns>
        public static double ConvertFromChordDefinition (LinearElement linearElement, double absoluteStation)
            {
            // Converts in the inverse direction, from chord distance to distance along; null
            // passes the value through.
            if (null == linearElement)
                {
                return absoluteStation;
                }
            return linearElement.GetDistanceAlongFromChordDistance (absoluteStation);
            } // ConvertFromChordDefinition

        /// <summary>
        /// In order to continue to support the concept that we have different modes of operation in UI we need to convert
        /// stationing if necessary.  This is a convenience funtion that grabs the stationing and passes most of the work off
        /// to an overload.
        /// We need to convert to distance along def AFTER calling this function.
        /// </summary>
        /// <param name="linearComplex"></param>
        /// <param name="absoluteStation"></param>
        public static double ConvertFromChordDefinition (LinearComplex linearComplex, double absoluteStation)
            {
            if (null == linearComplex)
                {
                return absoluteStation;
                }
            return linearComplex.GetDistanceAlongFromChordDistance (absoluteStation);
            } // ConvertFromChordDefinition

        /// <summary>
        /// In order to continue to support the concept that we have different modes of operation in UI we need to convert
        /// stationing if necessary.  This is a convenience funtion that grabs the stationing and passes most of the work off
        /// to an overload.
        /// We need to convert to distance along def AFTER calling this function.
        /// </summary>
        /// <param name="entity"></param>
        /// <param name="absoluteStation"></param>
        public static double ConvertFromChordDefinition (LinearEntity2dInPlan entity, double absoluteStation)
            {
            // A null entity or null geometry passes the value through.
            if (null == entity?.Geometry)
                {
                return absoluteStation;
                }
            return entity.Geometry.GetDistanceAlongFromChordDistance (absoluteStation);
            } // ConvertFromChordDefinition

        /// <summary>
        /// Takes a number in an external unit and returns a number in a masterunit
        /// </summary>
        /// <param name="num"></param>
        /// <returns></returns>
        public static double ConvertUnits (double num)
            {
            // Divides by the master-units-to-meters factor; with a factor of 0.3048, 10 becomes
            // about 32.81. A factor of 1 leaves values unchanged, which
            // AdjustForUnitLengthStationing uses as its test for meters.
            double scaleOfUnits = FormatSettingsConstants.GetMasterUnitsToMeters ();
            return (num / scaleOfUnits);
            }

        /// <summary>
        /// In order to continue to support the concept that we have different modes of operation in UI we need to convert
        /// stationing if necessary.  This is a convenience funtion that grabs the stationing and passes most of the work off
        /// to an overload.
        /// We need to convert to chrod def BEFORE calling this function.
        /// </summary>
        /// <param name="entity"></param>
        /// <param name="absoluteStation"></param>
        /// <returns></returns>
        public static int ConvertStationingXml (LinearEntity2dInPlan entity, double absoluteStation,
            ref double internalStation, ref double externalStation, ref string externalEquationName, bool isDistanceAlong = true)
            {
            // The distance along is converted to chord distance first, but only when an entity is
            // given. The provider then fills the three ref results and returns its status code.
            if (null != entity && isDistanceAlong)
                {
                absoluteStation = Helpers.ConvertToChordDefinition (entity, absoluteStation);
                }
            var myProvider = new FormatedStationProvider (entity);
            return myProvider.ConvertStationing (absoluteStation, ref internalStation, ref externalStation, ref externalEquationName);

            } // ConvertStationingXml

        public static string ConvertStationing (LinearEntity2dInPlan entity, double absoluteStation, bool isDistanceAlong = true)
            {
            if (null != entity && isDistanceAlong)
                {
                // Formats with the entity's stationing, at the provider's own precision; the
                // stationing is null when the entity or its stationing entity is missing.
                absoluteStation = Helpers.ConvertToChordDefinition (entity, absoluteStation);
                }
            var myProvider = new StationFomattingProvider ();
            var stationing = (entity?.StationingEntity?.Stationing);
            return myProvider.FormatValue (absoluteStation, stationing, null, myProvider.Precision);
            } // ConvertStationing

        /// <summary>
        /// In order to continue to support the concept that we have different modes of operation in UI we need to convert
        /// stationing if necessary.  This is a convenience funtion that grabs the stationing and passes most of the work off
        /// to an overload.
        /// We need to convert to chrod def BEFORE calling this function.
        /// </summary>
        /// <param name="entity"></param>
        /// <param name="absoluteStation"></param>
        /// <returns></returns>
        public static string ConvertStationingMoveBack (LinearEntity2dInPlan entity, double absoluteStation, double moveBack, bool isDistanceAlong = true)
            {
            if (null != entity && isDistanceAlong)
                {
                // Same chord conversion, after which the provider formats the station with the
                // move-back value.
                absoluteStation = Helpers.ConvertToChordDefinition (entity, absoluteStation);
                }
            var myProvider = new FormatedStationProvider (entity);
            return myProvider.ConvertStationing (absoluteStation, moveBack);
            } // ConvertStationingMoveBack

        //$(Disatnce * 100)/UnitLengthDistance = Internal/External Station

        public static double AdjustForUnitLengthStationing (double station, bool internalToExternal)
            {
            // have to handle GetMasterUnitsToMeters

            if (ConvertUnits(1.0) == 1.0 && DefaultOverrideUnitLengthStation)
                {
                // Applies only when master units equal meters (ConvertUnits(1.0) is 1.0) and the
                // override is on; otherwise the station passes through. Whole multiples of the
                // unit length are rescaled to hundreds (internal to external) or back again, and
                // the remainder is kept. A unit length outside (0, 100) falls back to 100, which
                // makes the converter 1. Example with unit 20: internal 47.5 has remainder 7.5 and
                // gives 40 × 5 + 7.5 = 207.5, and external 207.5 gives 200 × 0.2 + 7.5 = 47.5.
                // C#'s % keeps the sign, so -47.5 maps to -207.5.
                double stationing = 100.0;
                double unitLen = DefaultUnitLengthStationingLength;

                if (0.0 < unitLen && 100.0 > unitLen)
                    stationing = unitLen;

                double converter = internalToExternal ? 100.0 / stationing : stationing / 100.0;

                double remainder = 0.0;
                remainder = station % stationing;
                Double convertedValue = (station - remainder) * converter + remainder;

                return convertedValue;
                }
            return station;
            } // AdjustForUnitLengthStationing

        public static double AdjustExternalStationForUnitLengthStation (double station)
            {
            // Renormalises an external station whose part after the hundreds may exceed one unit
            // length; it does not check master units. The sign is set aside and restored at the
            // end.
            if (!DefaultOverrideUnitLengthStation)
                return station;

            double sign = station < 0.0 ? -1.0 : 1.0;
            double positiveStation = Math.Abs (station);

            // need to know everything before the decimal point.
            int stationNumber = (int)((long)(1000 * positiveStation + 0.5) / 100000.0);

            // stationNumber counts whole hundreds. The value is first rounded to the nearest
            // thousandth, so 299.9996 counts as 3 hundreds rather than 2. Each full unit length in
            // the remainder then moves up to the next hundred. Example with unit 20: 257.3 gives 2
            // hundreds and 57.3, two units roll over, and the result is 417.3.
            double remains = positiveStation - (stationNumber * 100);

            while (remains - DefaultUnitLengthStationingLength >= 0.0)
                {
                stationNumber++;
                remains -= DefaultUnitLengthStationingLength;
                }

            double newStationNumber = (double)(stationNumber) * 100.0;
            double reformatedStation = sign * (newStationNumber + remains);
            return reformatedStation;
            } // AdjustExternalStationForUnitLengthStation

        internal static bool DisabledMultiThreadedCorridorClipping
            {
            get
                {
                // True when the variable is present and not exactly "0" or "false". The comparison
                // is case-sensitive, so "False" or "no" return true. The variable is read on every
                // access, without caching.
                String multiThreadedToggle = NamedSettings.GetExpandedVariable ("CIVIL_DISABLE_CORRIDOR_CLIPPING_THREADING");
                if (!String.IsNullOrEmpty (multiThreadedToggle) && "0" != multiThreadedToggle && "false" != multiThreadedToggle)
                    return true;
                return false;
                }
            }

        internal static bool EnabledMultiThreadedTimingReports
            {
            get
                {
                // Same rule as the clipping toggle: any value other than empty, "0" or "false"
                // turns the timing reports on.
                String multiThreadedTimingReports = NamedSettings.GetExpandedVariable ("CIVIL_ENABLE_THREADING_TIMING_REPORTS");
                if (!String.IsNullOrEmpty (multiThreadedTimingReports) && "0" != multiThreadedTimingReports && "false" != multiThreadedTimingReports)
                    return true;
                return false;
                }
            }

        /// <summary>
        /// The values 0 to 3 double as indices into the distances array and as the loop range in
        /// GetComplexDirectionsByProximity; their order also decides ties there.
        /// </summary>
        enum PointDistance { StartStart, StartEnd, EndStart, EndEnd };

        /// <summary>
        /// Intersects the boundary with itself and looks for a real crossing. Three kinds of hit
        /// are ignored: hits on the extension, hits whose two positions coincide within 1e-3 chord
        /// distance (the element meeting itself at the same spot), and the closing pair of start
        /// against end. Any other hit returns true. A null collection, or no remaining hit, returns
        /// false.
        /// </summary>
        private static Boolean DrapeBoundaryIntersectsSelf (this LinearElement boundaryGeometry)
            {
            LinearIntersectionCollection selfIntersections = boundaryGeometry.Intersect (boundaryGeometry);
            if (null != selfIntersections)
                {
                foreach (LinearIntersection intersection in selfIntersections)
                    {
                    // if either or both of the intersections are on extension, ignore it
                    if (intersection.PointOn1.IsOnExtension || intersection.PointOn2.IsOnExtension)
                        {
                        continue;
                        }

                    LinearPoint point0 = intersection.PointOn1;
                    LinearPoint point1 = intersection.PointOn2;

                    // if they are on top of each other, ignore it
                    if (Math.Abs (point0.ChordDistance - point1.ChordDistance) <= 1e-3)
                        {
                        continue;
                        }
                    // if the point intersect is the start point, ignore it.
                    if (Math.Abs (point0.ChordDistance) <= 1e-3 && Math.Abs (point1.ChordDistance - boundaryGeometry.Length) <= 1e-3)
                        {
                        continue;
                        }
                    if (Math.Abs (point1.ChordDistance) <= 1e-3 && Math.Abs (point0.ChordDistance - boundaryGeometry.Length) <= 1e-3)
                        {
                        continue;
                        }

                    // if we have made it to this point we have a real intersection situation that will
                    //     create a crossing sitation if we create it.
                    return true;
                    }
                }
            return false;
            } // DrapeBoundaryIntersectsSelf

        public static Boolean CheckDrapeBoundary (this LinearEntity entity, DTMFeatureType featureType)
            {
            Boolean boundaryIsOkay = false;

            // The geometry comes from the element-based DTM rule for the feature type. Finding
            // none counts as not okay, as does a self-crossing.
            LinearElement boundaryGeometry = DTMEntityByElementsRule.GetEntityBaseGeometry (entity, featureType);
            if (null != boundaryGeometry)
                {
                if (!DrapeBoundaryIntersectsSelf (boundaryGeometry))
                    {
                    boundaryIsOkay = true;
                    }
                }
            return boundaryIsOkay;
            } // CheckDrapeBoundary

        /// <summary>
        /// Applies transforms to plan, profile, point, 3D and DTM entities through an object space.
        /// It removes the rules that drove them and rebuilds rules from the new geometry where the
        /// entity type allows.
        /// </summary>
        public class TransformEntities
            {
            #region EntityFactory
            /// <summary>
            /// Adapter that sends plan creations to the plan space's factory and profile creations
            /// to the long section space's factory. The closed-plan flag and the section extent are
            /// read from the long section space on each access.
            /// </summary>
            internal class EntityFactory : BaseProfileEntityFactory, ILinearEntity2dFactory
                {
                private PlanSpace m_planSpace;
                private LongSectionSpace m_longSectionSpace;

                public EntityFactory (PlanSpace planSpace, LongSectionSpace longSectionSpace)
                    {
                    m_planSpace = planSpace;
                    m_longSectionSpace = longSectionSpace;
                    }

                LinearEntity2d ILinearEntity2dFactory.CreateLinearEntity2d (LinearElement linearElement)
                    {
                    return m_planSpace.GetLinearEntity2dInPlanFactory ().CreateLinearEntity2d (linearElement);
                    }

                public override ProfileEntity CreateProfileEntity (ProfileElement profileElement)
                    {
                    return m_longSectionSpace.GetProfileEntityFactory ().CreateProfileEntity (profileElement);
                    }

                public override bool IsClosedPlanGeometry
                    {
                    get
                        {
                        return m_longSectionSpace.IsOnClosedPlanGeometry;
                        }
                    }

                public override double SectionSpaceExtent
                    {
                    get
                        {
                        return m_longSectionSpace.Extent;
                        }
                    }
                }
            #endregion

            /// <summary>
            /// Transforms a profile entity and re-rules it. onlySimplify returns at once, so
            /// everything below runs with the transform applied. When a rule exists, the building
            /// components are gathered before the rule is marked for deletion, because gathering
            /// reads that rule. Then the components are cleaned, a long section space is created if
            /// the plan entity lacks one, the geometry is transformed, and a new rule is built and
            /// persisted. Without a rule, only the geometry changes.
            /// </summary>
            public static void Transform (ProfileEntity profileEnt, Boolean onlySimplify, IObjectSpace objectSpace,
                CivilModel civilModel, PlanSpace planSpace, DTransform3d transformMetric)
                {
                if (onlySimplify)
                    return;
                // A profile without a horizontal reference is left untouched.
                LinearEntity2dInPlan linEnt2d = profileEnt.HorizontalReference;
                if (null != linEnt2d)
                    {
                    BaseLinearEntity2dRule graphRule = profileEnt.GeometricRule as BaseLinearEntity2dRule;
                    List<LinearEntity2d> buildingComponents = Helpers.TransformEntities.GatherBuildingComponents (profileEnt);

                    if (null != graphRule)
                        {
                        GeometricModel geomModel = profileEnt.GeometricSpace.GeometricModel;
                        objectSpace.PinObject (profileEnt);
                        objectSpace.MarkForDeletion (graphRule);
                        objectSpace.PersistChanges (graphRule);
                        Helpers.TransformEntities.CleanBuildingComponents (buildingComponents, objectSpace);

                        LongSectionSpace entLongSecSpace = linEnt2d.LongSectionSpace;
                        if (null == entLongSecSpace)
                            {
                            // The new rule needs a long section space on the profile's alignment,
                            // so one is created when absent.
                            entLongSecSpace = LongSectionSpace.CreateInstance (objectSpace, linEnt2d);
                            }

                        if (!onlySimplify)
                            {
                            profileEnt.AssignGeometry (Helpers.TransformEntities.ChangeGeometry (profileEnt.Geometry, transformMetric));
                            }

                        BaseLinearEntity2dRule newProfileRule = Helpers.TransformEntities.RuleProfile (objectSpace,
                            geomModel, entLongSecSpace, profileEnt);

                        objectSpace.PersistChanges (newProfileRule);
                        }
                    else
                        {
                        if (!onlySimplify)
                            {
                            profileEnt.AssignGeometry (Helpers.TransformEntities.ChangeGeometry (profileEnt.Geometry, transformMetric));
                            }
                        }
                    }
                } // Transform

            /// <summary>
            /// Builds the profile transform: a scale of station and elevation about the point (0,
            /// aboutElevation), followed by an elevation shift composed with it. Returns whether
            /// either was requested; when neither is, transform keeps the caller's value. Example:
            /// scaling elevation by 2 about 100, then shifting by 5, moves elevation 110 to 100 + 2
            /// × 10 + 5 = 125.
            /// </summary>
            static Boolean GetTransformProfile (ref DTransform3d transform, ProfileEntity profileEnt,
                bool isScaleProfile = false, bool isTranslateProfile = false,
                Double scaleStation = 1, Double scaleElevation = 1, Double translateElevation = 0, Double aboutElevation = 0)
                {
                DTransform3d tempTransform = DTransform3d.Identity;

                if (isScaleProfile)
                    {
                    DMatrix3d scaleMatrix = DMatrix3d.Identity;
                    scaleMatrix.ScaleColumnsInPlace(scaleStation, scaleElevation, 1);

                    DPoint3d scaleAboutPoint = DPoint3d.Zero;
                    scaleAboutPoint.Y = aboutElevation;

                    tempTransform = DTransform3d.FromMatrixAndFixedPoint(scaleMatrix, scaleAboutPoint);
                    transform = tempTransform;
                    }
                if (isTranslateProfile)
                    {
                    DTransform3d changeElevation = DTransform3d.FromTranslation(new DPoint3d(0.0, translateElevation, 0.0));
                    transform = DTransform3d.Multiply(changeElevation, tempTransform);
                    }

                return (isScaleProfile || isTranslateProfile);
                } // GetTransformProfile

            /// <summary>
            /// Replaces the plan geometry with its transformed copy and re-rules the alignment.
            /// Then, if the entity has an active profile and a profile scale or shift was
            /// requested, it transforms that profile with the profile transform rather than the
            /// plan transform, and persists the plan entity again.
            /// </summary>
            static public void Transform (LinearEntity2dInPlan ent, Boolean onlySimplify, IObjectSpace objectSpace,
                CivilModel civilModel, PlanSpace planSpace, DTransform3d transformMetric, bool isScaleProfile = false,
                bool isTranslateProfile = false, Double scaleStation = 1, Double scaleElevation = 1,
                Double translateElevation = 0, Double aboutElevation = 0)
                {
                ReplaceElement (ent, onlySimplify, ChangeGeometry (ent.Geometry, transformMetric), objectSpace, civilModel,
                    planSpace, true);

                LinearEntity2dInPlan planEnt = ent;
                if (null != planEnt)
                    {
                    LinearEntity2dInPlan profileInPlan = planEnt;
                    if (null != profileInPlan && null != profileInPlan.ActiveProfileEntity)
                        {
                        ProfileEntity profileEnt = profileInPlan.ActiveProfileEntity;
                        DTransform3d transform = DTransform3d.Identity;
                        if (GetTransformProfile (ref transform, profileEnt,
                            isScaleProfile, isTranslateProfile, scaleStation, scaleElevation, translateElevation, aboutElevation))
                            {
                            Transform (profileEnt, onlySimplify, objectSpace, civilModel, planSpace, transform);
                            objectSpace.PersistChanges (ent);
                            } //if (GetTransformProfile
                        }// if (null!=profileInPlan, check profile component facet of element transform
                    } // if (null != planEnt)
                } // transform LinearEntity2D

            /// <summary>
            /// Swaps an entity's geometry and rebuilds its rule with the default rule helper. With
            /// a rule: the components are gathered, the entity is pinned, the rule is deleted and
            /// persisted, the components are cleaned, the new geometry is assigned unless
            /// onlySimplify is set or the geometry is null, and a rule is built if ruleAlignment is
            /// set. Without a rule: geometry is assigned under the same conditions, and a rule is
            /// built only after an assignment and when the entity has a geometric model. A non-null
            /// entity is persisted last.
            /// </summary>
            static public void ReplaceElement (LinearEntity2dInPlan ent, Boolean onlySimplify, LinearElement newLinearElement,
                IObjectSpace objectSpace, CivilModel civilModel, PlanSpace planSpace, Boolean ruleAlignment = true)
                {
                LinearEntity2dInPlan en = ent;
                if (null != en)
                    {
                    LinearEntity2dInPlan linEnt2dInPlan = en;

                    List<LinearEntity2d> buildingComponents = Helpers.TransformEntities.GatherBuildingComponents (linEnt2dInPlan);

                    BaseLinearEntity2dRule graphRule = linEnt2dInPlan.GeometricRule as BaseLinearEntity2dRule;
                    if (null != graphRule)
                        {
                        GeometricModel geomModel = linEnt2dInPlan.GeometricSpace.GeometricModel;
                        objectSpace.PinObject (linEnt2dInPlan);
                        objectSpace.MarkForDeletion (graphRule);
                        objectSpace.PersistChanges (graphRule);
                        Helpers.TransformEntities.CleanBuildingComponents (buildingComponents, objectSpace);

                        if (!onlySimplify && null != newLinearElement)
                            {
                            linEnt2dInPlan.AssignGeometry (newLinearElement);
                            }

                        if (ruleAlignment)
                            {
                            BaseLinearEntity2dRule newElementRule = Helpers.TransformEntities.RuleAlignment (
                                objectSpace, geomModel, geomModel.PlanSpace, linEnt2dInPlan);
                            objectSpace.PersistChanges (newElementRule);
                            }
                        }
                    else
                        {
                        if (!onlySimplify && null != newLinearElement)
                            {
                            linEnt2dInPlan.AssignGeometry (newLinearElement);
                            if (ruleAlignment)
                                {
                                if (linEnt2dInPlan?.GeometricSpace?.GeometricModel != null)
                                    {
                                    GeometricModel geomModel = linEnt2dInPlan.GeometricSpace.GeometricModel;
                                    BaseLinearEntity2dRule newElementRule = Helpers.TransformEntities.RuleAlignment (
                                        objectSpace, geomModel, geomModel.PlanSpace, linEnt2dInPlan);
                                    objectSpace.PersistChanges (newElementRule);
                                    }
                                }
                            }
                        }
                    objectSpace.PersistChanges (linEnt2dInPlan);
                    }
                } // ReplaceElement

            static public void ReplaceElement (LinearEntity2dInPlan planEntity, Boolean onlySimplify, LinearElement newLinearElement,
                IObjectSpace objectSpace, Boolean ruleAlignment)
                {
                // Variant that throws on a null entity. It builds the new rule with
                // AddCivilRulesToExistingGeometryHelper.Create(true, false) and a factory chosen
                // per entity.
                if (null == planEntity)
                    {
                    throw new System.ArgumentException ("Invalid argument");
                    }

                // Entities with object settings get a GeometryAspectFactory carrying those
                // settings; others use the plan space's default plan-entity factory.
                Func<PlanSpace,ILinearEntity2dFactory> changeFactory = (PlanSpace planSpace) =>
                {
                    ILinearEntity2dFactory ret; var settings = planEntity.ObjectSettings;
                    if (null != settings)
                        {
                        ret = new GeometryAspectFactory (planSpace, settings);
                        }
                    else
                        {
                        ret = planSpace.GetLinearEntity2dInPlanFactory ();
                        }
                    return ret;
                };

                List<LinearEntity2d> buildingComponents = Helpers.TransformEntities.GatherBuildingComponents (planEntity);

                BaseLinearEntity2dRule graphRule = planEntity.GeometricRule as BaseLinearEntity2dRule;
                if (null != graphRule)
                    {
                    GeometricModel geomModel = planEntity.GeometricSpace.GeometricModel;
                    objectSpace.PinObject (planEntity);
                    objectSpace.MarkForDeletion (graphRule);
                    objectSpace.PersistChanges (graphRule);
                    Helpers.TransformEntities.CleanBuildingComponents (buildingComponents, objectSpace);

                    if (!onlySimplify && null != newLinearElement)
                        {
                        planEntity.AssignGeometry (newLinearElement);
                        }

                    if (ruleAlignment)
                        {
                        AddCivilRulesToExistingGeometryHelper rule = AddCivilRulesToExistingGeometryHelper.Create(true, false);
                        var factory = changeFactory(geomModel.PlanSpace);
                        BaseLinearEntity2dRule newElementRule = rule.RuleLinearEntity(
                            objectSpace, geomModel, planEntity, factory);
                        objectSpace.PersistChanges (newElementRule);
                        }
                    }
                else
                    {
                    if (!onlySimplify && null != newLinearElement)
                        {
                        planEntity.AssignGeometry (newLinearElement);
                        if (ruleAlignment)
                            {
                            GeometricModel geomModel = planEntity.GeometricSpace?.GeometricModel;
                            if (geomModel != null)
                                {
                                AddCivilRulesToExistingGeometryHelper rule = AddCivilRulesToExistingGeometryHelper.Create(true, false);
                                var factory = changeFactory(geomModel.PlanSpace);
                                BaseLinearEntity2dRule newElementRule = rule.RuleLinearEntity(
                                    objectSpace, geomModel, planEntity, factory);
                                objectSpace.PersistChanges(newElementRule);
                                }
                            }
                        }
                    }
                objectSpace.PersistChanges (planEntity);
                } // ReplaceElement

            /// <summary>
            /// Returns a depth-first list of the entities a complex rule is built from: each
            /// entry's entity, followed by that entity's own components. For an interval, those
            /// components are gathered through its base entity. An entity whose rule is not a
            /// complex rule contributes nothing.
            /// </summary>
            public static List<LinearEntity2d> GatherBuildingComponents (LinearEntity2d ent2d)
                {
                Boolean isPIBased;
                IEnumerable<ComplexRuleEntry> entries = Helpers.SimplifiedGeometry.GetBuidingComponents(ent2d, out isPIBased);

                List<LinearEntity2d> retList = new List<LinearEntity2d>();
                if (null != entries)
                    {
                    foreach (ComplexRuleEntry entry in entries)
                        {
                        LinearEntity2d entity = entry.LinearEntity2d;
                        retList.Add (entry.LinearEntity2d);
                        foreach (LinearEntity2d subEntry in GatherBuildingComponents( (null!=entry.LinearEntity2d.BaseLinearEntity2d)?entry.LinearEntity2d.BaseLinearEntity2d : entry.LinearEntity2d) )
                            {
                            retList.Add (subEntry);
                            }
                        }
                    }
                return retList;
                } // GatherBuildingComponents

            public static void CleanBuildingComponents (System.Collections.Generic.List<LinearEntity2d> buildingComponents, IObjectSpace objectSpace)
                {
                // Root components are deleted outright. For an interval, its base entity is
                // deleted only when that base has zero or one interval; bases holding more
                // intervals are kept.
                foreach (LinearEntity2d entity in buildingComponents)
                    {
                    if (null == entity.BaseLinearEntity2d)
                        {
                        objectSpace.MarkForDeletion (entity);
                        objectSpace.PersistChanges (entity);
                        }
                    else
                        {
                        LinearEntity2d parentEntity = entity.BaseLinearEntity2d;
                        if ((0 == parentEntity.IntervalsCount) || (1 == parentEntity.IntervalsCount))
                            {
                            objectSpace.MarkForDeletion (parentEntity);
                            objectSpace.PersistChanges (parentEntity);
                            }
                        }
                    }
                } // CleanBuildingComponents

            /// <summary>
            /// Transforms a point entity. Points in a point list are skipped entirely. Any point
            /// rule is deleted and persisted first. The transform is applied unless onlySimplify is
            /// set, and the point is persisted.
            /// </summary>
            public static void Transform (PointEntity ent, Boolean onlySimplify, IObjectSpace objectSpace,
                CivilModel civilModel, PlanSpace planSpace, LongSectionSpace longSectionSpace, DTransform3d transformMetric)
                {
                if (null != ent)
                    {
                    PointEntity2dInPlan pointEnt = ent as PointEntity2dInPlan;
                    if (null != pointEnt && pointEnt.IsInPointList)
                        return;

                    BasePointEntity2dRule geomRule = ent.GeometricRule as BasePointEntity2dRule;
                    if (null != geomRule)
                        {
                        GeometricModel geomModel = ent.GeometricSpace.GeometricModel;
                        objectSpace.PinObject (ent);
                        objectSpace.MarkForDeletion (geomRule);
                        objectSpace.PersistChanges (geomRule);
                        }
                    if (!onlySimplify)
                        {
                        ent.Transform (transformMetric);
                        }
                    objectSpace.PersistChanges (ent);
                    }
                } // Transform a Point

            /// <summary>
            /// Transforms a 3D entity; its rule is deleted first. A 3D entity with no parent plan
            /// entity gets its own geometry transformed. One that has a parent delegates to the
            /// plan transform, which also handles the active profile, and its own geometry is not
            /// assigned here.
            /// </summary>
            static public void Transform (LinearEntity3d ent3d, Boolean onlySimplify, IObjectSpace objectSpace,
                CivilModel civilModel, PlanSpace planSpace, LongSectionSpace longSectionSpace,
                DTransform3d transformMetric, bool isScaleProfile = false, bool isTranslateProfile = false,
                Double scaleStation = 1, Double scaleElevation = 1, Double translateElevation = 0, Double aboutElevation = 0)
                {
                LinearEntity3d linEnt3d = ent3d;
                if (null != linEnt3d)
                    {
                    LinearEntity2dInPlan linEnt2dInPlan = linEnt3d.ParentActiveLinearEntity2dInPlan;

                    ProfileEntity inPlanProfile = linEnt3d.ParentActiveProfile;

                    BaseGeometricRule graphRule = linEnt3d.GeometricRule;
                    if (null != graphRule)
                        {
                        GeometricModel geomModel = linEnt3d.GeometricSpace.GeometricModel;
                        objectSpace.PinObject (linEnt3d);
                        objectSpace.MarkForDeletion (graphRule);
                        objectSpace.PersistChanges (graphRule);
                        }

                    if (!onlySimplify && null == linEnt2dInPlan)
                        {
                        linEnt3d.AssignGeometry (Helpers.TransformEntities.ChangeGeometry (linEnt3d.BaseGeometry, transformMetric));
                        }

                    if (null != linEnt2dInPlan)
                        {
                        Transform (linEnt2dInPlan, onlySimplify, objectSpace,
                            civilModel, planSpace, transformMetric, isScaleProfile, isTranslateProfile,
                            scaleStation, scaleElevation, translateElevation, aboutElevation);
                        }

                    objectSpace.PersistChanges (linEnt3d);
                    }
                } // Transform a LinearEntity3d

            static public void Transform (Bentley.TerrainModelNET.DTM dtm, DTMEntity dtmEntity, Boolean onlySimplify, IObjectSpace objectSpace,
                DTransform3d transform)
                {
                // A null DTM skips both paths. With onlySimplify, the entity is pinned, its rule
                // deleted, and each source detached and deleted before the entity is persisted;
                // the points are not moved. Otherwise the callback moves every point through
                // DoTransform and returns true.
                if (null != dtm)
                    {
                    if (onlySimplify)
                        {
                        objectSpace.PinObject (dtmEntity);
                        BaseGeometricRule graphRule = dtmEntity.GeometricRule;
                        if (null != graphRule)
                            {
                            objectSpace.MarkForDeletion (graphRule);
                            objectSpace.PersistChanges (graphRule);
                            }
                        var sources = dtmEntity.GetAllDTMEntitySources(objectSpace);
                        foreach (IDTMSource source in sources)
                            {
                            dtmEntity.RemoveSource (source, false);
                            objectSpace.MarkForDeletion (source);
                            objectSpace.PersistChanges (source);
                            }

                        objectSpace.PersistChanges (dtmEntity);
                        }
                    else
                        {
                        DTMTransformCallbackDelegate mapTransform = ( DPoint3d[] imagePoints, Object arg ) => {
                            for( int i = 0; i < imagePoints.Length; ++i ) {
                                DoTransform(ref imagePoints[ i ], transform);
                            }
                        return true;
                        };

                        dtm.TransformPointsUsingCallback(mapTransform, null);
                        }
                    } // If there is a DTM
                } // Transform a DTM

            /// <summary>
            /// A fresh zero-length Line per point sends the point through the same element
            /// transform as the rest of the geometry. The transformed start is written back through
            /// the ref parameter.
            /// </summary>
            internal static void DoTransform( ref DPoint3d imagePoint, DTransform3d transform )
                {
                Line temp = Line.Create1 (imagePoint, imagePoint); // call transformation on a linear element.
                imagePoint = Helpers.TransformEntities.ChangeGeometry (temp, transform).StartPoint.Coordinates;
                }

            #region Rule_Helpers
            /// <summary>
            /// Rules the profile on the given long section space with the default rule helper; both
            /// trailing flags are false.
            /// </summary>
            static BaseLinearEntity2dRule RuleProfile (IObjectSpace objectSpace, GeometricModel geometricModel,
                LongSectionSpace entitylongSectionSpace, ProfileEntity profileEntity)
                {
                return
                    AddCivilRulesToExistingGeometryHelper.CreateDefault ().RuleLinearEntity (objectSpace, geometricModel, entitylongSectionSpace,
                        profileEntity, false, false);
                }

            /// <summary>
            /// Plan counterpart of RuleProfile, ruling the entity on the plan space with the same
            /// default helper and flags.
            /// </summary>
            static BaseLinearEntity2dRule RuleAlignment (IObjectSpace objectSpace, GeometricModel geometricModel,
                PlanSpace planSpace, LinearEntity2dInPlan entity)
                {
                return
                AddCivilRulesToExistingGeometryHelper.CreateDefault ().RuleLinearEntity (objectSpace, geometricModel, planSpace,
                        entity, false, false);
                }
            #endregion Rule_Helpers

            /// <summary>
            /// The plan, profile, 3D and DTM point transforms in this class all go through this
            /// call.
            /// </summary>
            static LinearElement ChangeGeometry (LinearElement geom, DTransform3d transform)
                {
                return geom.Transform (transform);
                } // Change of geometry
            } // Transform Elements

        /// <summary>
        /// Strips the rules from a plan or profile entity and rebuilds one from its current
        /// geometry, then disposes of the entities the old complex rule was built from. Component
        /// references are collected during DoSimplify and processed at its end. The list is
        /// appended to and never cleared in this class.
        /// </summary>
        public class SimplifiedGeometry
            {
            private List<ComponentReference> m_complexComponents = new List<ComponentReference> ();

            /// <summary>
            /// Set only by the profile DoSimplify, from the profile's geometric space.
            /// </summary>
            private LongSectionSpace m_longSectionSpace;
            /// <summary>
            /// Set by the plan DoSimplify; the profile DoSimplify leaves it alone.
            /// </summary>
            private LinearEntity2dInPlan m_linearEntity2dInPlan;
            private ProfileEntity m_profileEntity;

            /// <summary>
            /// Entity and direction of one complex-rule entry, captured while the rule still
            /// exists.
            /// </summary>
            private class ComponentReference
                {
                public ComplexRuleEntry.DirectionEnum Direction { get; private set; }
                public LinearEntity2d Entity { get; private set; }

                public ComponentReference (LinearEntity2d entity, ComplexRuleEntry.DirectionEnum direction)
                    {
                    this.Entity = entity;
                    this.Direction = direction;
                    }
                }

            /// <summary>
            /// Returns the entries of a plan complex rule or a profile complex rule, and reports
            /// whether that rule is PI-based. Any other rule, or no rule, gives null with isPIBased
            /// false.
            /// </summary>
            public static IEnumerable<ComplexRuleEntry> GetBuidingComponents (LinearEntity2d sourceEntity, out Boolean isPIBased)
                {
                isPIBased = false;
                BaseGeometricRule rule = sourceEntity.GeometricRule;
                ComplexLinElemToLinearEntity2dRule complexRule = rule as ComplexLinElemToLinearEntity2dRule;
                if (null != complexRule)
                    {
                    isPIBased = complexRule.ComplexRuleHelper.IsPIBased;
                    return complexRule.GetEntries ();
                    }
                else
                    {
                    ComplexProfileToProfilesRule profileComplexRule = rule as ComplexProfileToProfilesRule;
                    if (null != profileComplexRule)
                        {
                        isPIBased = profileComplexRule.ComplexRuleHelper.IsPIBased;
                        return profileComplexRule.GetEntries ();
                        }
                    }
                return null;
                } // GetBuidingComponents

            /// <summary>
            /// Decides whether an entity may be simplified. Only root entities (those without a
            /// base) qualify. A complex-ruled entity qualifies when its rule is not PI-based. A
            /// non-complex entity with at most one interval qualifies when it is standalone, or
            /// when it is a component of a complex whose rule is not PI-based. Every other case is
            /// refused, including root entities with several intervals.
            /// </summary>
            public static Boolean IsAcceptedForSimplify (LinearEntity2d sourceEntity)
                {
                Boolean retValue = false;
                Boolean optionCheck = false;

                if (null == sourceEntity.BaseLinearEntity2d)
                    {
                    IEnumerable<ComplexRuleEntry> compRuleEntry = Helpers.SimplifiedGeometry.GetBuidingComponents(sourceEntity, out optionCheck);
                    if (null != compRuleEntry)
                        {
                        if (!optionCheck)
                            retValue = true;
                        }
                    else if (sourceEntity.IntervalsCount <= 1)
                        {
                        //is this element a component of a complex having PI based rule?
                        ComplexRuleEntry componentEntry = ComplexRuleEntry.GetFromLinearEntity2d (sourceEntity);
                        if (null != componentEntry)
                            {
                            LinearEntity2d composerEntity = componentEntry.ParentEntity;
                            if (null != composerEntity)
                                {
                                // Only the PI-based flag of the parent's rule matters here; the
                                // returned entries are ignored.
                                Helpers.SimplifiedGeometry.GetBuidingComponents(composerEntity, out optionCheck);
                                if (!optionCheck)
                                    {
                                    retValue = true;
                                    }
                                }
                            }
                        else //its a simple element, ok to simplify
                            {
                            retValue = true;
                            }
                        }
                    }
                if (retValue)
                    return true;
                else
                    return false;
                } // IsAcceptedForSimplify

            /// <summary>
            /// Simplifies a plan entity. Its rule and complex-rule entries are read before the rule
            /// is deleted. Complex entries are recorded for later disposal, and an entity with one
            /// interval is simplified through that interval instead. After the rule is deleted, a
            /// new rule is built from geometry in bulk mode and persisted in bulk. Only then are
            /// the recorded components removed or deleted.
            /// </summary>
            public void DoSimplify (LinearEntity2dInPlan sourceEntity, IObjectSpace objectSpace, bool commandRuleActivation, CivilModel civilModel, ILinearEntity2dFactory factory)
                {
                // Just simplify the existing element and get rid of the rules.
                objectSpace.PinObject (sourceEntity);
                BaseGeometricRule rule = sourceEntity.GeometricRule;
                Boolean isPiBased;
                IEnumerable<ComplexRuleEntry> entries = Helpers.SimplifiedGeometry.GetBuidingComponents(sourceEntity, out isPiBased);

                LinearEntity2dInPlan entityToSimplify = sourceEntity;
                // Entries are present for any complex rule, PI-based or not.
                if (null != entries)
                    {
                    // we're pi-based
                    foreach (ComplexRuleEntry entry in entries)
                        {
                        LinearEntity2d entity = entry.LinearEntity2d;
                        m_complexComponents.Add (new ComponentReference (entry.LinearEntity2d, entry.Direction));
                        }
                    }
                else if (1 == entityToSimplify.IntervalsCount)
                    {
                    entityToSimplify = entityToSimplify.GetIntervalAt (0) as LinearEntity2dInPlan;
                    }
                else
                    {
                    entityToSimplify = sourceEntity;
                    }

                if (null != rule)
                    {
                    objectSpace.MarkForDeletion (rule);
                    objectSpace.PersistChanges (rule);
                    }
                // Bulk mode covers only the rule rebuild; PersistBulk follows before any component
                // is processed.
                objectSpace.StartBulkMode ();

                m_linearEntity2dInPlan = sourceEntity;
                m_profileEntity = null;

                ComplexRuleEntry.DirectionEnum[] reversEnum;
                AddCivilRulesToExistingGeometryHelper helper = AddCivilRulesToExistingGeometryHelper.Create(true, true);
                helper.BuildRuleFromGeometry (objectSpace, civilModel, factory, entityToSimplify, commandRuleActivation, out reversEnum);

                objectSpace.PersistBulk ();

                foreach (ComponentReference reference in m_complexComponents)
                    {
                    // Process the components: remove or simplify, etc. Handle the removal of other elements.
                    PreprocessExistingComponent (reference.Entity, objectSpace);
                    }
                } // DoSimplify

            /// <summary>
            /// Profile counterpart of the plan DoSimplify, with the same order of reading,
            /// deletion, rebuild and component disposal. It also records the profile's long section
            /// space.
            /// </summary>
            public void DoSimplify (ProfileEntity sourceEntity, IObjectSpace objectSpace, bool commandRuleActivation, CivilModel civilModel, BaseProfileEntityFactory factory)
                {
                // Just simplify the existing element and get rid of the rules.
                objectSpace.PinObject (sourceEntity);
                BaseGeometricRule rule = sourceEntity.GeometricRule;
                Boolean isPiBased;
                IEnumerable<ComplexRuleEntry> entries = Helpers.SimplifiedGeometry.GetBuidingComponents(sourceEntity, out isPiBased);

                ProfileEntity entityToSimplify = sourceEntity;
                if (null != entries)
                    {
                    // we're pi-based
                    foreach (ComplexRuleEntry entry in entries)
                        {
                        LinearEntity2d entity = entry.LinearEntity2d;
                        m_complexComponents.Add (new ComponentReference (entry.LinearEntity2d, entry.Direction));
                        }
                    }
                else if (1 == entityToSimplify.IntervalsCount)
                    {
                    entityToSimplify = entityToSimplify.GetIntervalAt (0) as ProfileEntity;
                    }
                else
                    {
                    entityToSimplify = sourceEntity;
                    }

                if (null != rule)
                    {
                    objectSpace.MarkForDeletion (rule);
                    objectSpace.PersistChanges (rule);
                    }
                objectSpace.StartBulkMode ();

                m_profileEntity = sourceEntity;
                m_longSectionSpace = m_profileEntity.GeometricSpace as LongSectionSpace;

                ComplexRuleEntry.DirectionEnum[] reversEnum;
                AddCivilRulesToExistingGeometryHelper helper = AddCivilRulesToExistingGeometryHelper.Create (true, true);

                helper.BuildRuleFromGeometry (objectSpace, civilModel, factory, entityToSimplify, commandRuleActivation, out reversEnum);

                objectSpace.PersistBulk ();

                foreach (ComponentReference reference in m_complexComponents)
                    {
                    // Process the components: remove or simplify, etc. Handle the removal of other elements.
                    PreprocessExistingComponent (reference.Entity, objectSpace);
                    }
                } // DoSimplify

            /// <summary>
            /// Disposes of one former component. A root entity is deleted. An interval is removed
            /// from its base's pool; the base is deleted once no intervals remain, and is persisted
            /// either way.
            /// </summary>
            static void PreprocessExistingComponent (LinearEntity2d currentEntity, IObjectSpace objectSpace)
                {
                if (null == currentEntity.BaseLinearEntity2d)
                    {
                    objectSpace.MarkForDeletion (currentEntity);
                    objectSpace.PersistChanges (currentEntity);
                    }
                else
                    {
                    LinearEntity2d parentEntity = currentEntity.BaseLinearEntity2d;
                    parentEntity.RemoveIntervalFromPool (currentEntity);
                    if (0 == parentEntity.IntervalsCount)
                        {
                        objectSpace.MarkForDeletion (parentEntity);
                        }
                    objectSpace.PersistChanges (parentEntity);
                    }
                } // PreprocessExistingComponent
            }
        }
    }
