/*
 * Keeps a 2D point tied to a linear base element. Every placement is projected perpendicular onto
 * the element, or onto its extension when extended geometry is enabled, and the resulting
 * coordinates, tangent and distance along are cached on the point. The
 * ConstrainedPointEntity2dRule in the rule holder owns the base-element reference and, optionally,
 * a DistanceAlong entry bound to a parameter; DistanceAlong reads and writes through that entry
 * when present and otherwise uses the cached previous distance. Callers move the point by
 * coordinates (SetCoordinates) or by distance (SetDistanceAlong, RelocateXYFromDistanceAlong). A
 * failed projection leaves the cached distance as NaN, which the rule reads as a reason not to
 * revalidate the point.
 */
using System;

using Bentley.Exceptions;
using Bentley.GeometryNET;

using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

using Bentley.Logging;
using Bentley.ECSystem.Logging;

namespace Bentley.RalmeNo.GeometryModel
    {
    public sealed class ConstrainedPointEntity2d : PointEntity2d
        {
        /// <summary>
        /// Tangent of the base element at the last projection; negative angles get π added, so a
        /// tangent of -π/2 is stored as π/2.
        /// </summary>
        private double m_previousTangent;
        /// <summary>
        /// Cached distance along, used by DistanceAlong when the rule has no DistanceAlong entry;
        /// NaN marks a failed projection.
        /// </summary>
        private double m_previousDistanceAlong;
        /// <summary>
        /// When true, projections and relocations use the result of Helpers.ExtendElement on the
        /// base geometry instead of the geometry itself.
        /// </summary>
        private bool m_useExtendedGeometry;

        /// <summary>
        /// Creates a point whose rule has no DistanceAlong entry, so DistanceAlong falls back to
        /// the cached value.
        /// </summary>
        internal static ConstrainedPointEntity2d Create (int tag, BaseConstrainedPointOwnerRule owner, LinearEntity2d baseElement, DPoint3d coordinates, bool useExtendedGeometry)
            {
            ConstrainedPointEntity2d cp2d = new ConstrainedPointEntity2d (tag, owner, baseElement, coordinates, useExtendedGeometry);
            return cp2d;
            }

        /// <summary>
        /// Creates a point whose rule stores distAlong in a DistanceAlong entry, so reads and
        /// writes of DistanceAlong go through that parameter.
        /// </summary>
        internal static ConstrainedPointEntity2d Create (int tag, BaseConstrainedPointOwnerRule owner, LinearEntity2d baseElement, DPoint3d coordinates, bool useExtendedGeometry, DistanceAlongParameter distAlong)
            {
            ConstrainedPointEntity2d cp2d = new ConstrainedPointEntity2d (tag, owner, baseElement, coordinates, useExtendedGeometry, distAlong);
            return cp2d;
            }

        /// <summary>
        /// Creates a point from an already computed LinearPoint, taking its tangent and distance
        /// from it instead of from a fresh projection.
        /// </summary>
        internal static ConstrainedPointEntity2d Create (int tag, BaseConstrainedPointOwnerRule owner, LinearEntity2d baseElement, LinearPoint pntOn)
            {
            ConstrainedPointEntity2d cp2d = new ConstrainedPointEntity2d (tag, owner, baseElement, pntOn);

            return cp2d;
            }

        /// <summary>
        /// Chains to the four-argument constructor, which creates the rule and projects onto the
        /// plain base geometry with the extension flag still false; the flag is applied only
        /// afterwards.
        /// </summary>
        private ConstrainedPointEntity2d (int tag, BaseConstrainedPointOwnerRule owner, LinearEntity2d baseElement, DPoint3d coordinates, bool useExtendedGeometry) : this (tag, owner, baseElement, coordinates)
            {
            m_useExtendedGeometry = useExtendedGeometry;
            // The first projection ignored the extension; a failed one left a NaN previous
            // distance, so the point is projected again onto the extended geometry.
            if (useExtendedGeometry)
                {
                // If the second projection also fails, SetCoordinates writes NaN again, so this 0
                // survives only a successful projection onto the extended geometry.
                PreviousDistanceAlong = 0.0;
                SetCoordinates (baseElement, coordinates, false);
                }
            }

        /// <summary>
        /// Same sequence as the constructor above, but the chained constructor builds a rule
        /// carrying a DistanceAlong entry for distAlong.
        /// </summary>
        private ConstrainedPointEntity2d (int tag, BaseConstrainedPointOwnerRule owner, LinearEntity2d baseElement, DPoint3d coordinates, bool useExtendedGeometry, DistanceAlongParameter distAlong) : this (tag, owner, baseElement, coordinates, distAlong)
            {
            m_useExtendedGeometry = useExtendedGeometry;
            if (useExtendedGeometry)
                {
                PreviousDistanceAlong = 0.0;
                SetCoordinates (baseElement, coordinates, false);
                }
            }

        /// <summary>
        /// The chained constructor receives the extension point when pntOn lies past the element,
        /// so its projection starts from the same location pntOn reports.
        /// </summary>
        private ConstrainedPointEntity2d (int tag, BaseConstrainedPointOwnerRule owner, LinearEntity2d baseElement, LinearPoint pntOn)
              : this (tag, owner, baseElement, pntOn.IsOnExtension ? pntOn.PointOnExtension : pntOn.Coordinates)
            {
            // pntOn must come from this base element's own geometry; a point measured on any other
            // element is rejected with ArgumentOutOfRangeException.
            if (pntOn.LinearElement != baseElement.BaseGeometry)
                throw new ArgumentOutOfRangeException ("pntOn");

            m_previousTangent = pntOn.TangentDirection;
            if (m_previousTangent < 0.0)
                {
                m_previousTangent += Math.PI;
                }

            // Written last so the distance from pntOn overrides the 0 and NaN that a failed
            // projection in the chained constructor would leave, updating the rule's entry when
            // present and the cache.
            DistanceAlong = pntOn.DistanceAlong;
            }

        /// <summary>
        /// Created by the field initializer, so it already exists when the constructors below store
        /// the new rule in it; RuleHolder can swap in another holder.
        /// </summary>
        private IObjectHolder m_constrainedPointEntity2dRuleHolder = new ObjectHolder ();

        private ConstrainedPointEntity2d (int tag, BaseConstrainedPointOwnerRule owner, LinearEntity2d baseElement, DPoint3d coordinates) 
              : base (coordinates)
            {
            m_useExtendedGeometry = false;
            // The rule constructor takes the mandatory reference to baseElement and registers
            // itself with owner under tag; BaseElement and DistanceAlong depend on this rule being
            // in the holder.
            ConstrainedPointEntity2dRule rule = new ConstrainedPointEntity2dRule (this, tag, owner, baseElement);
            m_constrainedPointEntity2dRuleHolder.ObjectReference = rule;
            GeometryClass = GeometryClass.InternalConstruction;
            // synchDistance is false, so only coordinates and tangent come from the projection;
            // the distance is left for the rule's entry or the caller to set.
            SetCoordinates (baseElement, coordinates, false);
            }

        private ConstrainedPointEntity2d (int tag, BaseConstrainedPointOwnerRule owner, LinearEntity2d baseElement, DPoint3d coordinates, DistanceAlongParameter distAlong) 
              : base (coordinates)
            {
            m_useExtendedGeometry = false;
            ConstrainedPointEntity2dRule rule = new ConstrainedPointEntity2dRule (this,  tag, owner, baseElement, distAlong);
            m_constrainedPointEntity2dRuleHolder.ObjectReference = rule;
            GeometryClass = GeometryClass.InternalConstruction;
            SetCoordinates (baseElement, coordinates, false);
            }

        /// <summary>
        /// Builds a point without a rule or projected coordinates; Rule, BaseElement and
        /// DistanceAlong depend on RuleHolder later being given a holder that contains a rule.
        /// </summary>
        private ConstrainedPointEntity2d () : base (false)
            {
            }

        private ConstrainedPointEntity2d (bool assignNewSyncId) : base (assignNewSyncId: assignNewSyncId)
            {
            }

        internal static new ConstrainedPointEntity2d Create ()
            {
            return new ConstrainedPointEntity2d ();
            }

        /// <summary>
        /// Rebinds the rule's DistanceAlong entry to another parameter; the call goes straight to
        /// the entry, so the rule must have one.
        /// </summary>
        internal void SetDistanceParameter (DistanceAlongParameter parameter)
            {
            Rule.ReplaceDistanceParameter (parameter);
            }

        /// <summary>
        /// Gets/Sets the base element of this instance.
        /// </summary>
        public LinearEntity2d BaseElement
            {
            get
                {
                return Rule.BaseElement;
                }
            set
                {
                Rule.BaseElement = value;
                }
            }

        private LinearElement GetBaseReferenceGeometry (LinearEntity2d baseElement)
            {
            if (!m_useExtendedGeometry)
                {
                return baseElement.BaseGeometry;
                }

            return Helpers.ExtendElement (baseElement.BaseGeometry);
            }

        /// <summary>
        /// Exposes the cached tangent; the setter stores a value as given, without adding π to
        /// negative angles.
        /// </summary>
        internal double TangentDirection
            {
            get
                {
                return m_previousTangent;
                }
            set
                {
                m_previousTangent = value;
                }
            }

        internal double PreviousDistanceAlong
            {
            get
                {
                return m_previousDistanceAlong;
                }
            set
                {
                m_previousDistanceAlong = value;
                }
            }

        /// <summary>
        /// Gets/Sets distance along value in meters.
        /// </summary>
        public double DistanceAlong
            {
            get
                {
                // The rule's DistanceAlong entry wins; only a rule without that entry falls back
                // to the cached previous distance.
                if (Rule.DistanceAlongEntry != null)
                    return Rule.DistanceAlongEntry.Value;

                return PreviousDistanceAlong;
                }
            set
                {
                // The setter tolerates a missing rule, and the cache always receives the written
                // value.
                if (Rule != null)
                    {
                    if (Rule.DistanceAlongEntry != null)
                        Rule.DistanceAlongEntry.Value = value;
                    }

                PreviousDistanceAlong = value;
                }
            }

        internal static ILogger Log
            { 
            get
                {
                // The logger is created on first access and kept in s_logger for later calls.
                if (s_logger == null)
                    {
                    s_logger = LoggerManager.CreateLogger (typeof (ConstrainedPointEntity2d).ToString ());
                    }
                return s_logger;
                } 
            }
        static ILogger s_logger;

        internal ConstrainedPointEntity2dRule Rule
            {
            get
                {
                return m_constrainedPointEntity2dRuleHolder.ObjectReference as ConstrainedPointEntity2dRule;
                }
            }


        /// <summary>
        /// Projects coordinates perpendicular onto the reference geometry, snaps the point to the
        /// projection (the extension point when it lies beyond the element) and caches the tangent;
        /// the distance along is written only when synchDistance is true.
        /// </summary>
        private void SetCoordinates (LinearEntity2d baseElement, DPoint3d coordinates, bool synchDistance)
            {
            LinearPoint pnt = GetBaseReferenceGeometry (baseElement).ProjectPointOnPerpendicular (coordinates);
            if (pnt != null)
                {
                if (pnt.IsOnExtension)
                    {
                    this.Coordinates = pnt.PointOnExtension;
                    }
                else
                    {
                    this.Coordinates = pnt.Coordinates;
                    }

                m_previousTangent = pnt.TangentDirection;
                if (m_previousTangent < 0.0)
                    {
                    m_previousTangent += Math.PI;
                    }

                if (synchDistance)
                    {
                    DistanceAlong = pnt.DistanceAlong;
                    }
                }
            else
                {
                this.Coordinates = coordinates;
                // Projection failed: the raw coordinates and a zero tangent are kept.
                // DistanceAlong must be set before NaN is written, because its setter also writes
                // the cache; swapped, the cache would hold 0 instead of the NaN that
                // ConstrainedPointEntity2dRule.Evaluate checks before marking the point valid.
                DistanceAlong = 0.0;
                PreviousDistanceAlong = Double.NaN;
                m_previousTangent = 0.0;
                }
            }

        /// <summary>
        /// Moves the point by coordinates onto the current base element and, unlike the
        /// constructors, also synchronises the distance along.
        /// </summary>
        internal void SetCoordinates (DPoint3d coordinates)
            {
            SetCoordinates (BaseElement, coordinates, true);
            }

        internal void SetDistanceAlong (Double distanceAlong)
            {
            RelocateXYFromDistanceAlong (distanceAlong, true);
            }

        /// <summary>
        /// Shifts the point one unit in X and one in Y, keeping Z, without projecting it back onto
        /// the base element.
        /// </summary>
        internal void SetError ()
            {
            this.Coordinates = new DPoint3d (this.Coordinates.X + 1.0, this.Coordinates.Y + 1.0, this.Coordinates.Z);
            }

        /// <summary>
        /// Places the point at distanceAlong with zero offset on the reference geometry. The rule
        /// passes setDistance false when the distance came from its own parameter, so the value is
        /// not written back into the entry that triggered the move.
        /// </summary>
        internal void RelocateXYFromDistanceAlong (Double distanceAlong, bool setDistance)
            {
            LinearPoint pnt = GetBaseReferenceGeometry(BaseElement).GetPointAtDistanceOffset (distanceAlong, 0.0);
            if (pnt.IsOnExtension)
                {
                this.Coordinates = pnt.PointOnExtension;
                }
            else
                {
                this.Coordinates = pnt.Coordinates;
                }

            m_previousTangent = pnt.TangentDirection;
            if (m_previousTangent < 0.0)
                {
                m_previousTangent += Math.PI;
                }

            if (setDistance)
                {
                if (pnt.IsOnExtension)
                    {
                    // Past the element, the stored distance is the distance along the element plus
                    // the distance along the extension.
                    DistanceAlong = pnt.DistanceAlong + pnt.DistanceOnExtension;
                    }
                else
                    {
                    DistanceAlong = pnt.DistanceAlong;
                    }
                }
            }
            /// <summary>
            /// Direct access to the holder, so a holder and the rule in it can be attached to a
            /// point created without one.
            /// </summary>
            internal IObjectHolder RuleHolder
            {
            get
                {
                return m_constrainedPointEntity2dRuleHolder;
                }
            set
                {
                m_constrainedPointEntity2dRuleHolder = value;
                }
            }

        internal bool UseExtendedGeometry
            {
            get
                {
                return m_useExtendedGeometry;
                }
             }

        /// <summary>
        /// Changes only the flag; the coordinates stay put until the next projection or relocation.
        /// </summary>
        internal void SetUseExtendedGeometry (bool status)
            {
            m_useExtendedGeometry = status;
            }

        /// <summary>
        /// Projects the current coordinates onto the reference geometry without changing any state
        /// of the point.
        /// </summary>
        public LinearPoint Project ()
            {
            return GetBaseReferenceGeometry (BaseElement).ProjectPointOnPerpendicular (Coordinates);
            }

        /// <summary>
        /// Reads the owner through the rule, so the holder must contain a rule.
        /// </summary>
        internal BaseConstrainedPointOwnerRule OwningRule
            {
            get
                {
                return (this.m_constrainedPointEntity2dRuleHolder.ObjectReference as ConstrainedPointEntity2dRule).OwningRule;
                }
            }

        }
    }
