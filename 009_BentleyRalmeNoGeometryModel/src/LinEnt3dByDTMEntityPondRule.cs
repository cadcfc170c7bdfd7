/*
 * Computes a pond on a referenced DTM and returns its outline as a 3D line string. The pond is
 * seeded at the end point of a referenced 3D trace line or, when no trace is referenced, at a
 * stored reference point. The seed is draped onto the DTM and, if it lands on the surface, its
 * draped X and Y are passed to CalculatePond. Volume, depth and elevation from a successful
 * calculation are kept in fields for readers after the build. CheckIntegrity accepts either seed
 * source but requires the DTM.
 */
using System;

using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.TerrainModel;
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class LinEnt3dByDTMEntityPondRule : BaseLinEnt3dRule
        {
        /// <summary>
        /// Both references are registered as mandatory, but TracePath is added only by the
        /// trace-based constructor.
        /// </summary>
        public enum ReferenceTags : uint
            {
            DTMElement = 1,

            TracePath,
            };

        public enum EntryTags : uint
            {
            ReferencePoint = 1,

            }

        /// <summary>
        /// Which ponds to show. The field defaults to Active, and both constructors overwrite it
        /// with the caller's option.
        /// </summary>
        public enum ShowPond
            {
            All = 1,
            Active = 2,
            }

        protected LinEnt3dByDTMEntityPondRule ()
            {
            }

        /// <summary>
        /// Creates an uninitialized Rule
        /// </summary>
        internal static LinEnt3dByDTMEntityPondRule Create()
            {
            return new LinEnt3dByDTMEntityPondRule();
            }

        /// <summary>
        /// This overload stores no reference point; the trace end is used instead, so
        /// ReferencePoint stays null.
        /// </summary>
        public LinEnt3dByDTMEntityPondRule(CivilModel civilModel, DTMEntity dtmEntity, LinearEntity3d descentTraceReference, Bentley.RalmeNo.Objects.OptionEntry<ShowPond> showPond, ILinearEntity3dFactory factory) : base(civilModel)
            {
            AddMandatoryReferenceEntity((uint)ReferenceTags.DTMElement, dtmEntity);
            AddMandatoryReferenceEntity((uint)ReferenceTags.TracePath, descentTraceReference);
            m_showPond = showPond;

            CreateGeometry(factory, true);
            }

        /// <summary>
        /// Point-based overload: no trace reference is registered, so ConstructTarget falls back to
        /// ReferencePoint when DescentTraceReference reads as null.
        /// </summary>
        public LinEnt3dByDTMEntityPondRule(CivilModel civilModel, DTMEntity dtmEntity, PointEntry referencePoint, Bentley.RalmeNo.Objects.OptionEntry<ShowPond> ShowPond, ILinearEntity3dFactory factory) : base(civilModel)
            {
            AddMandatoryReferenceEntity((uint) ReferenceTags.DTMElement, dtmEntity);

            AddEntry((uint) EntryTags.ReferencePoint, referencePoint);
            m_showPond = ShowPond;

            CreateGeometry(factory, true);
            }

        public PointEntry ReferencePoint
            {
            get { return GetEntry((uint) EntryTags.ReferencePoint) as PointEntry; }
            }

        public DTMEntity ReferenceDTMEntity
            {
            get { return GetReferenceEntity<DTMEntity> (((uint) ReferenceTags.DTMElement)); }
            }

        /// <summary>
        /// Volume, Depth and Elevation hold the results of the last successful pond calculation. A
        /// calculation that returns without a usable result resets only Volume to zero, and the
        /// earlier null returns leave all three unchanged.
        /// </summary>
        public double Volume
            {
            get { return m_volume; }
            set { m_volume = value; }
            }

        public double Depth
            {
            get { return m_depth; }
            set { m_depth = value; }
            }

        public double Elevation
            {
            get { return m_elevation; }
            set { m_elevation = value; }
            }

        public Bentley.RalmeNo.Objects.OptionEntry<ShowPond> ShowPondValue
            {
            get { return m_showPond; }
            set { m_showPond = value; }
            }

        public LinearEntity3d DescentTraceReference
            {
            get { return GetReferenceEntity<LinearEntity3d> (((uint) ReferenceTags.TracePath)); }
            }


        /// <summary>
        /// This method constructs the LineString3d that will be used as geometry for this rule's LinearEntity3d.
        /// </summary>
        protected override LinearElement ConstructTarget()
            {
            // The outer catch turns any exception into null, including the one raised when neither
            // a trace nor a reference point is available.
            try
                {
                if (ReferenceDTMEntity == null)
                    {
                    return null;
                    }
                DTM referenceDtm = ReferenceDTMEntity.DTM;
                DPoint3d bestPond;
                // The trace wins when both inputs are present, and only the X and Y of its end
                // point are kept. Whichever seed is chosen, only the draped X and Y reach
                // CalculatePond.
                if (DescentTraceReference != null)
                    {
                    bestPond = new DPoint3d(DescentTraceReference.BaseGeometry.EndPoint.Coordinates.X, DescentTraceReference.BaseGeometry.EndPoint.Coordinates.Y);
                    }
                else
                    {
                    bestPond = ReferencePoint.Value;
                    }
                DTMDrapedPoint drapedResult = referenceDtm.DrapePoint(bestPond);
                // A seed in a void or outside the model gives no pond, so no geometry is built and
                // the stored results are left as they were.
                if (drapedResult.Code == DTMDrapedPointCode.Void || drapedResult.Code == DTMDrapedPointCode.External)
                    {
                    return null;
                    }

                PondCalculation pondCalculation;
                try
                    {
                    pondCalculation = referenceDtm.CalculatePond (drapedResult.Coordinates.X, drapedResult.Coordinates.Y);
                    }
                catch // old DTM ocasionally fails with error.
                    {
                    return null;
                    }

                // A calculation that did not complete or produced no features clears Volume; Depth
                // and Elevation keep their previous values.
                if (!pondCalculation.Calculated || pondCalculation.PondFeatures == null)
                    {
                    Volume = 0;
                    return null;
                    }

                m_volume = pondCalculation.Volume;
                m_depth = pondCalculation.Depth;
                m_elevation = pondCalculation.Elevation;


                LineString3d ls = null;

                    // Only the first random breakline feature becomes the outline and other
                    // feature types are skipped. If none is found, the result is null even though
                    // the pond results were stored.
                    foreach (DTMDynamicFeatureInfo feature in pondCalculation.PondFeatures)
                        {
                        if (feature.FeatureType == DTMDynamicFeatureType.RandomBreakLine)
                            {
                            ls = new LineString3d (feature.FeaturePoints);
                            break;
                            }
                        }
                return ls;
                }
            catch
                {
                return null;
                }
            }

        protected override void CheckIntegrity(ModelIntegrityReport report)
            {
            base.CheckIntegrity(report);

            // The reference point is required only when there is no trace to seed from.
            if (ReferencePoint == null && DescentTraceReference == null)
                {
                report.AddLog(true, this, " : Missing ReferencePoint.");
                }

            if (null == ReferenceDTMEntity)
                {
                report.AddLog(true, this, " : Missing ReferenceDTMEntity.");
                }
            }

        private double m_volume;
        private double m_depth;
        private double m_elevation;
        private OptionEntry<ShowPond> m_showPond = new OptionEntry<ShowPond> (ShowPond.Active);
        }
    }
