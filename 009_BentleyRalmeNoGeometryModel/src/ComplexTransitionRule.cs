using System;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;

using Bentley.GeometryNET;

using Sector = Bentley.RalmeNo.LinearGeometry.ComplexConstructions.TransitionSector;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Abstract base class for rules defining geometries in the horizontal alignment containers that
    /// are constructed by means of either a radius, a through point, or sector points between two tangent entities.
    /// </summary>
    public abstract class ComplexTransitionRule : TransitionRule
    {
        private enum EntryTag
        {
            /// <summary>
            /// One tag slot holds either a RadiusEntry or a PointEntry, never both. The Radius and
            /// ThruPoint properties tell them apart by type, so exactly one of them is non-null
            /// while the slot is filled.
            /// </summary>
            RadiusOrThruPoint = 10,
            /// <summary>
            /// The two taper slots per side are read with types that depend on the taper definition
            /// method. Entry1 is a distance or a signed distance, and Entry2 is a signed distance
            /// or a ratio.
            /// </summary>
            BackTaperEntry1 = 11,
            BackTaperEntry2 = 12,
            AheadTaperEntry1 = 13,
            AheadTaperEntry2 = 14,
            StartSectorPoint = 15,
            EndSectorPoint = 16,
            /// <summary>
            /// The radius ratio slots are optional. They stay empty unless a ratio was given, and
            /// the getters then return null.
            /// </summary>
            BackRadiusRatio = 17,
            AheadRadiusRatio = 18,
        }

        private bool m_backTaperOffsetRelativeToBaseElement;
        private bool m_aheadTaperOffsetRelativeToBaseElement;
        private OptionEntry<TaperDefinitionMethod> m_backTaperDefinition = new OptionEntry<TaperDefinitionMethod>(TaperDefinitionMethod.None);
        private OptionEntry<TaperDefinitionMethod> m_aheadTaperDefinition = new OptionEntry<TaperDefinitionMethod>(TaperDefinitionMethod.None);
        /// <summary>
        /// The sector picks one geometric solution out of several candidates. It is kept as its own
        /// option, apart from the element entries, so it stays meaningful when the back, ahead or
        /// target geometry is updated.
        /// </summary>
        private OptionEntry<TransitionSector> m_sector = new OptionEntry<TransitionSector>(default(TransitionSector)); //defines distinct geometrical solution, need it to stay valid also after update of BTL, ATL or target geometry (which are separate entry in 4.0) 
        
        private OptionEntry<FilletMethod> m_type = new OptionEntry<FilletMethod>(FilletMethod.Curve);
        /// <summary>
        /// This flag is only stored and exposed through isSectorNeedReevaluation. Nothing in this
        /// class reads it when deciding geometry.
        /// </summary>
        bool m_sectorNeedRecalculation;

        /// <summary>
        /// Constructor for conveniance. Derived classes may us it to walkaround the initialisation of the Model property. 
        /// </summary>
        internal ComplexTransitionRule()
        {
        }

        /// <summary>
        /// Tangent entities are explicitly referenced.<para/>
        /// A curve path is defined either by a radius, a through point or a sector point pair.<para/>
        /// </summary>
        /// <param name="civilModel">The model in which the rule is created.</param>
        /// <param name="type">Type of curve being defined.</param>
        /// <param name="radius">Radius defining curve geometry.</param>
        /// <param name="backElementReference">The back tangent entity reference.</param>
        /// <param name="backOffset">The back offset entry of the tangent.</param>
        /// <param name="backTaperDefinition">The back taper definition.</param>
        /// <param name="backTransitionDefinition">The back transition definition.</param>
        /// <param name="backRadiusRatio">The back radius ratio.</param>
        /// <param name="aheadElementReference">The ahead tangent entity reference.</param>
        /// <param name="aheadOffset">The ahead offset entry of the tangent.</param>
        /// <param name="aheadTaperDefinition">The ahead taper definition.</param>
        /// <param name="aheadTransitionDefinition">The ahead transition definition.</param>
        /// <param name="aheadRadiusRatio">The ahead radius ratio.</param>
        /// <param name="sector">The sector to use to disambiguise the solutions.</param>
        /// <param name="truncateOption">The TransitionExtendOrTrimElementOption.</param>
        public ComplexTransitionRule(CivilModel civilModel,
            OptionEntry<FilletMethod> type, RadiusEntry radius,
            LinearEntity2d backElementReference, OffsetEntry backOffset,
            TaperDefinition backTaperDefinition, TransitionDefinition backTransitionDefinition, NaturalRatioEntry backRadiusRatio,
            LinearEntity2d aheadElementReference, OffsetEntry aheadOffset,
            TaperDefinition aheadTaperDefinition, TransitionDefinition aheadTransitionDefinition, NaturalRatioEntry aheadRadiusRatio,
            OptionEntry<TransitionSector> sector, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption
            , IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, backElementReference, backOffset, backTransitionDefinition, aheadElementReference, aheadOffset, aheadTransitionDefinition,
                   truncateOption, constrainedPointEntity2dFactory)
        {
            // Entries are stored as shallow copies, so the rule holds its own entry objects rather
            // than the caller's instances.
            AddEntry((int)EntryTag.RadiusOrThruPoint, radius.ShallowCopy());
            // The taper setters run after AddEntry for the radius and need the base constructor to
            // have finished, because they add entries through the same entry store.
            SetBackTaperDefinition(backTaperDefinition);
            SetAheadTaperDefinition(aheadTaperDefinition);
            m_sector = sector;
            m_type = type;

            // A null ratio adds no entry at all. This is how the overloads without ratios leave
            // both ratio slots empty.
            if (backRadiusRatio != null)
            {
                AddEntry((int)EntryTag.BackRadiusRatio, backRadiusRatio.ShallowCopy());
            }
            if (aheadRadiusRatio != null)
            {
                AddEntry((int)EntryTag.AheadRadiusRatio, aheadRadiusRatio.ShallowCopy());
            }
        }

        /// <summary>
        /// Tangent entities are explicitly referenced.<para/>
        /// A curve path is defined either by a radius, a through point or a sector point pair.<para/>
        /// Effectively represents ComplexArc.
        /// </summary>
        /// <param name="civilModel">The model in which the rule is created.</param>
        /// <param name="type">Type of curve being defined.</param>
        /// <param name="radius">Radius defining curve geometry.</param>
        /// <param name="backElementReference">The back tangent entity reference.</param>
        /// <param name="backOffset">The back offset entry of the tangent.</param>
        /// <param name="backTaperDefinition">The back taper definition.</param>
        /// <param name="backTransitionDefinition">The back transition definition.</param>
        /// <param name="aheadElementReference">The ahead tangent entity reference.</param>
        /// <param name="aheadOffset">The ahead offset entry of the tangent.</param>
        /// <param name="aheadTaperDefinition">The ahead taper definition.</param>
        /// <param name="aheadTransitionDefinition">The ahead transition definition.</param>
        /// <param name="sector">The sector to use to disambiguise the solutions.</param>
        /// <param name="truncateOption">The TransitionExtendOrTrimElementOption.</param>
        public ComplexTransitionRule(CivilModel civilModel,
            OptionEntry<FilletMethod> type, RadiusEntry radius,
            LinearEntity2d backElementReference, OffsetEntry backOffset,
            TaperDefinition backTaperDefinition, TransitionDefinition backTransitionDefinition,
            LinearEntity2d aheadElementReference, OffsetEntry aheadOffset,
            TaperDefinition aheadTaperDefinition, TransitionDefinition aheadTransitionDefinition,
            OptionEntry<TransitionSector> sector, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption
            , IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : this(civilModel, type, radius, backElementReference, backOffset,
            backTaperDefinition, backTransitionDefinition, null,
            aheadElementReference, aheadOffset, aheadTaperDefinition, aheadTransitionDefinition, null,
            sector, truncateOption, constrainedPointEntity2dFactory)
        { }

        /// <summary>
        /// Simplified constructor for ComprexArc - all info is available in ITransition
        /// </summary>
        /// <param name="civilModel">The model in which the rule is created.</param>
        /// <param name="backElementReference">The back tangent entity reference.</param>
        /// <param name="aheadElementReference">The ahead tangent entity reference.</param>
        /// <param name="transition">The transition definition.</param>
        public ComplexTransitionRule(CivilModel civilModel, LinearEntity2d backElementReference, LinearEntity2d aheadElementReference, IComplexTransitionRuleInput transition,
            OptionEntry<TransitionExtendOrTrimElementOption> truncateOption
            , IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, backElementReference, transition.StartOffset, transition.BackTransition, aheadElementReference, transition.EndOffset, transition.AheadTransition,
                   truncateOption, constrainedPointEntity2dFactory)
        {
            // All curve-defining values come from the transition input. Radius must be non-null
            // here because it is shallow-copied without a check.
            AddEntry((int)EntryTag.RadiusOrThruPoint, transition.Radius.ShallowCopy());
            SetBackTaperDefinition(transition.BackTaper);
            SetAheadTaperDefinition(transition.AheadTaper);
            m_sector = transition.Sector;
            m_type = transition.Method;
        }

        /// <summary>
        /// Tangent entities are explicitly referenced.<para/>
        /// A curve path is defined either by a radius, a through point or a sector point pair.<para/>
        /// </summary>
        /// <param name="civilModel">The model in which the rule is created.</param>
        /// <param name="type">Type of curve being defined.</param>
        /// <param name="thruPoint">The point through which the curve path passes through.</param>
        /// <param name="backElementReference">The back tangent entity reference.</param>
        /// <param name="backOffset">The back offset entry of the tangent.</param>
        /// <param name="backTaperDefinition">The back taper definition.</param>
        /// <param name="backTransitionDefinition">The back transition definition.</param>
        /// <param name="backRadiusRatio">The back radius ratio.</param>
        /// <param name="aheadElementReference">The ahead tangent entity reference.</param>
        /// <param name="aheadOffset">The ahead offset entry of the tangent.</param>
        /// <param name="aheadTaperDefinition">The ahead taper definition.</param>
        /// <param name="aheadTransitionDefinition">The ahead transition definition.</param>
        /// <param name="aheadRadiusRatio">The ahead radius ratio.</param>
        /// <param name="sector">The sector to use to disambiguise the solutions.</param>
        /// <param name="truncateOption">The TransitionExtendOrTrimElementOption.</param>

        public ComplexTransitionRule(CivilModel civilModel,
            OptionEntry<FilletMethod> type, PointEntry thruPoint,
            LinearEntity2d backElementReference, OffsetEntry backOffset,
            TaperDefinition backTaperDefinition, TransitionDefinition backTransitionDefinition, NaturalRatioEntry backRadiusRatio,
            LinearEntity2d aheadElementReference, OffsetEntry aheadOffset,
            TaperDefinition aheadTaperDefinition, TransitionDefinition aheadTransitionDefinition, NaturalRatioEntry aheadRadiusRatio,
            OptionEntry<TransitionSector> sector, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption
            , IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, backElementReference, backOffset, backTransitionDefinition, aheadElementReference, aheadOffset, aheadTransitionDefinition,
                truncateOption, constrainedPointEntity2dFactory)
        {
            AddEntry((int)EntryTag.RadiusOrThruPoint, thruPoint.ShallowCopy());
            SetBackTaperDefinition(backTaperDefinition);
            SetAheadTaperDefinition(aheadTaperDefinition);
            m_sector = sector;
            m_type = type;

            if (backRadiusRatio != null)
            {
                AddEntry((int)EntryTag.BackRadiusRatio, backRadiusRatio.ShallowCopy());
            }
            if (aheadRadiusRatio != null)
            {
                AddEntry((int)EntryTag.AheadRadiusRatio, aheadRadiusRatio.ShallowCopy());
            }
        }

        /// <summary>
        /// Tangent entities are explicitly referenced.<para/>
        /// A curve path is defined either by a radius, a through point or a sector point pair.<para/>
        /// </summary>
        /// <param name="civilModel">The model in which the rule is created.</param>
        /// <param name="type">Type of curve being defined.</param>
        /// <param name="thruPoint">The point through which the curve path passes through.</param>
        /// <param name="backElementReference">The back tangent entity reference.</param>
        /// <param name="backOffset">The back offset entry of the tangent.</param>
        /// <param name="backTaperDefinition">The back taper definition.</param>
        /// <param name="backTransitionDefinition">The back transition definition.</param>
        /// <param name="aheadElementReference">The ahead tangent entity reference.</param>
        /// <param name="aheadOffset">The ahead offset entry of the tangent.</param>
        /// <param name="aheadTaperDefinition">The ahead taper definition.</param>
        /// <param name="aheadTransitionDefinition">The ahead transition definition.</param>
        /// <param name="sector">The sector to use to disambiguise the solutions.</param>
        /// <param name="truncateOption">The TransitionExtendOrTrimElementOption.</param>

        public ComplexTransitionRule(CivilModel civilModel,
            OptionEntry<FilletMethod> type, PointEntry thruPoint,
            LinearEntity2d backElementReference, OffsetEntry backOffset,
            TaperDefinition backTaperDefinition, TransitionDefinition backTransitionDefinition,
            LinearEntity2d aheadElementReference, OffsetEntry aheadOffset,
            TaperDefinition aheadTaperDefinition, TransitionDefinition aheadTransitionDefinition,
            OptionEntry<TransitionSector> sector, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption
            , IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : this(civilModel, type, thruPoint, backElementReference, backOffset,
            backTaperDefinition, backTransitionDefinition, null,
            aheadElementReference, aheadOffset, aheadTaperDefinition, aheadTransitionDefinition, null,
            sector, truncateOption, constrainedPointEntity2dFactory)
        { }

        /// <summary>
        /// Arcs are explicitly referenced.<para/>
        /// A curve path is defined either by a radius, a through point or a sector point pair.<para/>
        /// </summary>
        /// <param name="civilModel">The model in which the rule is created.</param>
        /// <param name="radius">Radius defining curve geometry.</param>
        /// <param name="backArcReference">The back arc entity reference.</param>
        /// <param name="backOffset">The back offset entry of the tangent.</param>
        /// <param name="backTransitionDefinition">The back transition definition.</param>
        /// <param name="aheadArcReference">The ahead arc entity reference.</param>
        /// <param name="aheadOffset">The ahead offset entry of the tangent.</param>
        /// <param name="aheadTransitionDefinition">The ahead transition definition.</param>
        /// <param name="transitionSector">The sector to use to disambiguise the solutions.</param>
        /// <param name="truncateOption">The TransitionExtendOrTrimElementOption.</param>

        public ComplexTransitionRule(CivilModel civilModel,
            RadiusEntry radius,
            LinearEntity2d backArcReference, OffsetEntry backOffset,
            TransitionDefinition backTransitionDefinition,
            LinearEntity2d aheadArcReference, OffsetEntry aheadOffset,
            TransitionDefinition aheadTransitionDefinition,
            OptionEntry<TransitionSector> transitionSector, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption
            , ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, backArcReference, backOffset, backTransitionDefinition, aheadArcReference, aheadOffset, aheadTransitionDefinition,
                   truncateOption, constrainedPointEntity2dFactory)
        {
            // Arc-referenced overloads take no taper definitions, so both taper methods keep their
            // None default and FilletType is forced to Curve.
            AddEntry((int)EntryTag.RadiusOrThruPoint, radius.ShallowCopy());
            m_sector = transitionSector;
            // The factory parameter is not used in this body.
            m_type = new OptionEntry<FilletMethod>(FilletMethod.Curve);
        }

        /// <summary>
        /// Arcs are explicitly referenced.<para/>
        /// A curve path is defined either by a radius, a through point or a sector point pair.<para/>
        /// </summary>
        /// <param name="civilModel">The model in which the rule is created.</param>
        /// <param name="thruPoint">The point through which the curve path passes through.</param>
        /// <param name="backArcReference">The back arc entity reference.</param>
        /// <param name="backOffset">The back offset entry of the tangent.</param>
        /// <param name="backTransitionDefinition">The back transition definition.</param>
        /// <param name="aheadArcReference">The ahead arc entity reference.</param>
        /// <param name="aheadOffset">The ahead offset entry of the tangent.</param>
        /// <param name="aheadTransitionDefinition">The ahead transition definition.</param>
        /// <param name="transitionSector">The sector to use to disambiguise the solutions.</param>
        /// <param name="truncateOption">The TransitionExtendOrTrimElementOption.</param>
        public ComplexTransitionRule(CivilModel civilModel,
            PointEntry thruPoint,
            LinearEntity2d backArcReference, OffsetEntry backOffset,
            TransitionDefinition backTransitionDefinition,
            LinearEntity2d aheadArcReference, OffsetEntry aheadOffset,
            TransitionDefinition aheadTransitionDefinition,
            OptionEntry<TransitionSector> transitionSector, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption
            , ILinearEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, backArcReference, backOffset, backTransitionDefinition, aheadArcReference, aheadOffset, aheadTransitionDefinition,
                   truncateOption, constrainedPointEntity2dFactory)
        {
            AddEntry((int)EntryTag.RadiusOrThruPoint, thruPoint.ShallowCopy());
            m_sector = transitionSector;
            m_type = new OptionEntry<FilletMethod>(FilletMethod.Curve);
        }

        /// <summary>
        /// Gets the OptionEntry that defines the type of curve being defined.
        /// </summary>
        public OptionEntry<FilletMethod> FilletType { get { return m_type; } set { m_type = value; } }

        /// <summary>
        /// Gets the RadiusEntry that defines the curve of the symmetric complex transition.<para/>
        /// Will return null if the transition curve is defined by the through point or sector point entries.
        /// </summary>
        public RadiusEntry Radius { get { return GetEntry((int)EntryTag.RadiusOrThruPoint) as RadiusEntry; } }

        /// <summary>
        /// Gets the entry that defines the ratio of back radius to intermediate radius.
        /// </summary>
        public NaturalRatioEntry BackRadiusRatio { get { return GetEntry((int)EntryTag.BackRadiusRatio) as NaturalRatioEntry; } }

        /// <summary>
        /// Gets the entry that defines the ratio of ahead radius to intermediate radius.
        /// </summary>
        public NaturalRatioEntry AheadRadiusRatio { get { return GetEntry((int)EntryTag.AheadRadiusRatio) as NaturalRatioEntry; } }

        /// <summary>
        /// Gets the ThruPoint entry. <para/>
        /// Will return null if the curve is defined by the radius or the sector point entries.
        /// </summary>
        public virtual PointEntry ThruPoint { get { return GetEntry((int)EntryTag.RadiusOrThruPoint) as PointEntry; } }
        /// <summary>
        /// Gets the Through Point of the back sector point. <para/>
        /// Will return null if the curve is defined by the radius.
        /// </summary>
        public virtual PointEntry StartSectorPoint { get { return GetEntry((int)EntryTag.StartSectorPoint) as PointEntry; } }
        /// <summary>
        /// Gets the Through Point of the ahead sector point. <para/>
        /// Will return null if the curve is defined by the radius.
        /// </summary>
        public virtual PointEntry EndSectorPoint { get { return GetEntry((int)EntryTag.EndSectorPoint) as PointEntry; } }

        /// <summary>
        /// Gets the back taper definition first entry. May be a DistanceEntry or SignedDistanceEntry.
        /// </summary>
        public Entry BackTaperEntry1 { get { return GetEntry((int)EntryTag.BackTaperEntry1); } }

        /// <summary>
        /// Gets the back taper definition second entry. May be a DistanceEntry or RatioEntry.
        /// </summary>
        public Entry BackTaperEntry2 { get { return GetEntry((int)EntryTag.BackTaperEntry2); } }

        /// <summary>
        /// Gets the ahead taper definition first entry. May be a DistanceEntry or SignedDistanceEntry.
        /// </summary>
        public Entry AheadTaperEntry1 { get { return GetEntry((int)EntryTag.AheadTaperEntry1); } }

        /// <summary>
        /// Gets the ahead taper definition second entry. May be a DistanceEntry or RatioEntry.
        /// </summary>
        public Entry AheadTaperEntry2 { get { return GetEntry((int)EntryTag.AheadTaperEntry2); } }

        /// <summary>
        /// Gets or sets whether the back taper is defined relative to the edge or base element.
        /// </summary>
        public bool BackTaperOffsetRelativeToBaseElement
        {
            get { return m_backTaperOffsetRelativeToBaseElement; }
            set { m_backTaperOffsetRelativeToBaseElement = value; }
        }

        /// <summary>
        /// Gets or sets whether the ahead taper is defined relative to the edge or base element.
        /// </summary>
        public bool AheadTaperOffsetRelativeToBaseElement
        {
            get { return m_aheadTaperOffsetRelativeToBaseElement; }
            set { m_aheadTaperOffsetRelativeToBaseElement = value; }
        }

        /// <summary>
        /// Transition sector
        /// </summary>
        public OptionEntry<TransitionSector> TransitionSector
        {
            get { return m_sector; }
            set { m_sector = value; }
        }

        /// <summary>
        /// Gets or sets whether the back taper entries are to be interpreted as an Offset and Length pair,
        /// as an Offset and Ratio pair, as a Length and Ratio pair.
        /// </summary>
        public OptionEntry<TaperDefinitionMethod> BackTaperDefinitionMethod
        {
            get { return m_backTaperDefinition; }
            set { m_backTaperDefinition = value; }
        }

        /// <summary>
        /// Gets or sets whether the ahead taper entries are to be interpreted as an Offset and Length pair,
        /// as an Offset and Ratio pair, as a Length and Ratio pair.
        /// </summary>
        public OptionEntry<TaperDefinitionMethod> AheadTaperDefinitionMethod
        {
            get { return m_aheadTaperDefinition; }
            set { m_aheadTaperDefinition = value; }
        }

        /// <summary>
        /// Checks this instance for plan model integrity.
        /// </summary>
        /// <param name="report">The report.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            // GetBackTaperDefinition never returns null. It falls back to an empty definition, so
            // the integrity check always runs on both sides.
            GetBackTaperDefinition().CheckIntegrity(report, this);
            GetAheadTaperDefinition().CheckIntegrity(report, this);
        }

        /// <summary>
        /// Gets the sector in the defining region nearest to the entered nearPoint.
        /// </summary>
        /// <param name="loop">True if the alignment is defined in a loop.</param>
        /// <param name="nearPoint">The reference point.</param>
        public TransitionSector GetSector(bool loop, DPoint3d nearPoint)
        {
            // A fresh constructor is used each time. Setting NearPoint here does not change any
            // state stored on the rule.
            TLCLTFromAnyToAnyConstructor complexConstruct = GetTLCLT();
            complexConstruct.NearPoint = nearPoint;
            return complexConstruct.GetNearPointSector(loop, nearPoint);
        }

        /// <summary>
        /// Checks whether solution needs to be recalculated as another should be applied after element update.
        /// </summary>
        public bool isSectorNeedReevaluation { get { return m_sectorNeedRecalculation; } set { m_sectorNeedRecalculation = value; } }

        /// <summary>
        /// Sets the through point of the curve.
        /// </summary>
        /// <param name="throughPoint">The value to set.</param>
        public void SetThroughPoint(PointEntry throughPoint)
        {
            // Three cases apply. An empty slot is added to. A radius in the slot is swapped for a
            // point, which turns the curve into one defined by a through point. A point already in
            // the slot is replaced only when the reference differs.
            Entry radiusOrThruPoint = GetEntry((int)EntryTag.RadiusOrThruPoint);
            if (null == radiusOrThruPoint)
            {
                // Add entry.
                AddEntry((int)EntryTag.RadiusOrThruPoint, throughPoint.ShallowCopy());
            }
            else if (radiusOrThruPoint is RadiusEntry)
            {
                // Entry type change.
                ReplaceEntry((int)EntryTag.RadiusOrThruPoint, Radius, throughPoint.ShallowCopy());
            }
            else if (throughPoint != ThruPoint)
            {
                // Value update.
                ReplaceEntry((int)EntryTag.RadiusOrThruPoint, ThruPoint, throughPoint.ShallowCopy());
            }
        }

        /// <summary>
        /// Sets the sector points of the curve.
        /// </summary>
        /// <param name="sectorPoint1">The first value to set.</param>
        /// <param name="sectorPoint2">The second value to set.</param>
        public void SetSectorPoints(PointEntry sectorPoint1, PointEntry sectorPoint2)
        {
            Entry startSectorPoint = GetEntry((int)EntryTag.StartSectorPoint);
            // A null first point removes the start sector entry when one exists. Otherwise the
            // entry is added or replaced with a copy of the argument.
            if (sectorPoint1 == null && startSectorPoint != null)
            {
                RemoveEntry((int)EntryTag.StartSectorPoint, startSectorPoint);
            }
            else if (startSectorPoint == null)
            {
                // Add entry.
                AddEntry((int)EntryTag.StartSectorPoint, sectorPoint1.ShallowCopy());
            }
            else
            {
                // Value update.
                ReplaceEntry((int)EntryTag.StartSectorPoint, StartSectorPoint, sectorPoint1.ShallowCopy());
            }

            // The end sector entry follows the same add, replace or remove pattern, and the null
            // test here uses the first point.
            Entry endSectorPoint = GetEntry((int)EntryTag.EndSectorPoint);
            if (sectorPoint1 == null && endSectorPoint != null)
            {
                RemoveEntry((int)EntryTag.EndSectorPoint, endSectorPoint);
            }
            else if (endSectorPoint == null)
            {
                // Add entry.
                AddEntry((int)EntryTag.EndSectorPoint, sectorPoint2.ShallowCopy());
                // This return ends the method and has no effect on anything else, because this is
                // the last step.
                return;
            }
            else
            {
                // Value update.
                ReplaceEntry((int)EntryTag.EndSectorPoint, EndSectorPoint, sectorPoint2.ShallowCopy());
            }
        }

        /// <summary>
        /// Sets the radius of the symmetric arc.
        /// </summary>
        /// <param name="radius">The value to set.</param>
        public void SetRadius(RadiusEntry radius)
        {
            // This mirrors SetThroughPoint. Setting a radius over a point changes the slot's type
            // and turns the curve back into one defined by a radius.
            Entry radiusOrThruPoint = GetEntry((int)EntryTag.RadiusOrThruPoint);
            if (null == radiusOrThruPoint)
            {
                // Add entry.
                AddEntry((int)EntryTag.RadiusOrThruPoint, radius.ShallowCopy());
            }
            else if (radiusOrThruPoint is PointEntry)
            {
                // Entry type change.
                ReplaceEntry((int)EntryTag.RadiusOrThruPoint, ThruPoint, radius.ShallowCopy());
            }
            else if (Radius != radius)
            {
                // Value update.
                ReplaceEntry((int)EntryTag.RadiusOrThruPoint, Radius, radius.ShallowCopy());
            }
        }

        /// <summary>
        /// Sets the radius ratio between intermediate and back geometry.
        /// </summary>
        /// <param name="ratio">The ratio entry.</param>
        public void SetBackRadiusRatio(NaturalRatioEntry ratio)
        {
            // An empty slot is added to, and an existing entry is replaced only when it is a
            // different instance. A null ratio is shallow-copied without a check.
            if (GetEntry((int)EntryTag.BackRadiusRatio) == null)
            {
                AddEntry((int)EntryTag.BackRadiusRatio, ratio.ShallowCopy());
            }
            else if (BackRadiusRatio != ratio)
            {
                ReplaceEntry((int)EntryTag.BackRadiusRatio, BackRadiusRatio, ratio.ShallowCopy());
            }
        }

        /// <summary>
        /// Sets the radius ratio between intermediate and ahead geometry.
        /// </summary>
        /// <param name="ratio">The ratio entry.</param>
        public void SetAheadRadiusRatio(NaturalRatioEntry ratio)
        {
            // Same rule as the back ratio: add when empty, and replace only when the reference
            // differs.
            if (GetEntry((int)EntryTag.AheadRadiusRatio) == null)
            {
                AddEntry((int)EntryTag.AheadRadiusRatio, ratio.ShallowCopy());
            }
            else if (AheadRadiusRatio != ratio)
            {
                ReplaceEntry((int)EntryTag.AheadRadiusRatio, AheadRadiusRatio, ratio.ShallowCopy());
            }
        }


        /// <summary>
        /// Sets the taper definition on the back side of the curve element.
        /// </summary>
        /// <param name="taperDefinition">The back taper definition to set.</param>
        public void SetBackTaperDefinition(TaperDefinition taperDefinition)
        {
            // Set up the entries according to the definition method.
            if (taperDefinition.DefinitionMethod != TaperDefinitionMethod.None)
            {
                // Add or reset the first entry.
                if (null == BackTaperEntry1)
                {
                    AddEntry((int)EntryTag.BackTaperEntry1, taperDefinition.Entry1.ShallowCopy());
                }
                else if (BackTaperEntry1 != taperDefinition.Entry1)
                {
                    ReplaceEntry((int)EntryTag.BackTaperEntry1, BackTaperEntry1, taperDefinition.Entry1.ShallowCopy());
                }

                // Add or reset the second entry.
                if (null == BackTaperEntry2)
                {
                    AddEntry((int)EntryTag.BackTaperEntry2, taperDefinition.Entry2.ShallowCopy());
                }
                else if (BackTaperEntry2 != taperDefinition.Entry2)
                {
                    ReplaceEntry((int)EntryTag.BackTaperEntry2, BackTaperEntry2, taperDefinition.Entry2.ShallowCopy());
                }

                // Set up the back taper relative to baseElement option.
                BackTaperOffsetRelativeToBaseElement = taperDefinition.GetEndOffsetRelativeToBaseElemenOption();
            }
            else
            {
                // Clear unused entries.
                if (BackTaperEntry1 != null)
                {
                    RemoveEntry((int)EntryTag.BackTaperEntry1, BackTaperEntry1);
                }
                if (BackTaperEntry2 != null)
                {
                    RemoveEntry((int)EntryTag.BackTaperEntry2, BackTaperEntry2);
                }
            }

            // Set the taper definition method.
            m_backTaperDefinition.Value = taperDefinition.DefinitionMethod;
        }

        /// <summary>
        /// Sets the taper definition on the ahead side of the curve element.
        /// </summary>
        /// <param name="taperDefinition">The ahead taper definition to set.</param>
        public void SetAheadTaperDefinition(TaperDefinition taperDefinition)
        {
            // Set up the entries according to the definition method.
            if (taperDefinition.DefinitionMethod != TaperDefinitionMethod.None)
            {
                // Add or reset the first entry.
                if (null == AheadTaperEntry1)
                {
                    AddEntry((int)EntryTag.AheadTaperEntry1, taperDefinition.Entry1.ShallowCopy());
                }
                else if (AheadTaperEntry1 != taperDefinition.Entry1)
                {
                    ReplaceEntry((int)EntryTag.AheadTaperEntry1, AheadTaperEntry1, taperDefinition.Entry1.ShallowCopy());
                }

                // Add or reset the second entry.
                if (null == AheadTaperEntry2)
                {
                    AddEntry((int)EntryTag.AheadTaperEntry2, taperDefinition.Entry2.ShallowCopy());
                }
                else if (AheadTaperEntry2 != taperDefinition.Entry2)
                {
                    ReplaceEntry((int)EntryTag.AheadTaperEntry2, AheadTaperEntry2, taperDefinition.Entry2.ShallowCopy());
                }

                // Set up the ahead taper relative to baseElement option.
                AheadTaperOffsetRelativeToBaseElement = taperDefinition.GetEndOffsetRelativeToBaseElemenOption();
            }
            else
            {
                // Clear unused entries.
                if (AheadTaperEntry1 != null)
                {
                    RemoveEntry((int)EntryTag.AheadTaperEntry1, AheadTaperEntry1);
                }
                if (AheadTaperEntry2 != null)
                {
                    RemoveEntry((int)EntryTag.AheadTaperEntry2, AheadTaperEntry2);
                }
            }

            // Set the taper definition method.
            m_aheadTaperDefinition.Value = taperDefinition.DefinitionMethod;
        }

        /// <summary>
        /// Gets the back taper definition.
        /// </summary>
        /// <returns>The taper definition.</returns>
        public TaperDefinition GetBackTaperDefinition()
        {
            TaperDefinition definition = null;

            // The types of the two entries are chosen by the method, and each as-cast gives null
            // on a type mismatch rather than throwing.
            if (m_backTaperDefinition.Value == TaperDefinitionMethod.LengthOffset)
            {
                definition = new TaperDefinition(BackTaperEntry1 as DistanceEntry, BackTaperEntry2 as SignedDistanceEntry);
            }
            else if (m_backTaperDefinition.Value == TaperDefinitionMethod.LengthRatio)
            {
                definition = new TaperDefinition(BackTaperEntry1 as DistanceEntry, BackTaperEntry2 as RatioEntry);
            }
            else if (m_backTaperDefinition.Value == TaperDefinitionMethod.OffsetRatio)
            {
                definition = new TaperDefinition(BackTaperEntry1 as SignedDistanceEntry, BackTaperEntry2 as RatioEntry);
            }

            // Any method other than the three handled here, including None, falls through to a
            // default TaperDefinition. The relative-to-base flag is then not applied.
            if (definition != null)
            {
                definition.SetEndOffsetRelativeToBaseElemenOption(m_backTaperOffsetRelativeToBaseElement);

                return definition;
            }

            return new TaperDefinition();
        }

        /// <summary>
        /// Gets the ahead taper definition.
        /// </summary>
        /// <returns>The taper definition.</returns>
        public TaperDefinition GetAheadTaperDefinition()
        {
            TaperDefinition definition = null;

            // This follows the same mapping as the back side: the method decides how Entry1 and
            // Entry2 are read.
            if (m_aheadTaperDefinition.Value == TaperDefinitionMethod.LengthOffset)
            {
                definition = new TaperDefinition(AheadTaperEntry1 as DistanceEntry, AheadTaperEntry2 as SignedDistanceEntry);
            }
            else if (m_aheadTaperDefinition.Value == TaperDefinitionMethod.LengthRatio)
            {
                definition = new TaperDefinition(AheadTaperEntry1 as DistanceEntry, AheadTaperEntry2 as RatioEntry);
            }
            else if (m_aheadTaperDefinition.Value == TaperDefinitionMethod.OffsetRatio)
            {
                definition = new TaperDefinition(AheadTaperEntry1 as SignedDistanceEntry, AheadTaperEntry2 as RatioEntry);
            }

            if (definition != null)
            {
                definition.SetEndOffsetRelativeToBaseElemenOption(m_aheadTaperOffsetRelativeToBaseElement);

                return definition;
            }

            return new TaperDefinition();
        }

        /// <summary>
        /// Return taper geometry on ahead side of the curve if possible
        /// </summary>
        /// <returns></returns>
        public LinearElement GetAheadTaperGeometry()
        {
            // No taper geometry is returned while the target is not Valid, so callers get null
            // rather than geometry that is out of date.
            if (m_aheadTaperDefinition.Value != TaperDefinitionMethod.None && TargetLinearEntity.State == State.Valid)
            {
                // Only a LinearComplex target can hold a separate taper component. A plain element
                // returns null even when an ahead taper is defined.
                LinearComplex fullComplex = TargetLinearEntity.BaseGeometry as LinearComplex;
                if (fullComplex != null)
                {
                    LinearElement[] components = fullComplex.GetSubLinearElements();
                    // The ahead taper is taken to be the last component. If that component is not
                    // a Line, the cast gives null.
                    return components[components.Length - 1] as Line;
                }
            }

            return null;
        }

        /// <summary>
        /// Gets the curve geometry from the target linear entity.
        /// </summary>
        /// <returns>Returns null if the curve type is NoCurve.</returns>
        public CircularArc GetCurveGeometry()
        {
            // With NoCurve there is no arc in the result, so null is returned without looking at
            // the target.
            if (m_type.Value != FilletMethod.NoCurve)
            {
                return GetTargetCurveGeometry();
            }

            return null;
        }

        /// <summary>
        /// Gets the radius from the target linear entity.
        /// </summary>
        public double GetRadius()
        {
            // If no arc can be found, this returns 0.0 instead of null, so callers cannot tell a
            // missing arc apart from a zero radius.
            CircularArc arc = GetTargetCurveGeometry();
            if (null != arc)
            {
                return arc.Radius;
            }

            return 0.0;
        }

        internal override Taper GetBackTaper()
        {
            TaperDefinition backTaperDefinition = GetBackTaperDefinition();
            // This cast requires GetTaper to return a Taper, including for the default definition
            // when the method is None.
            Taper taper = (Taper)backTaperDefinition.GetTaper();
            // The taper offset is always overwritten with the rule's back offset, whatever the
            // definition held. The offset entry must have a value, or the cast from Value fails.
            taper.Offset = (double)this.BackOffset.Value;
            taper.EndOffsetRelativeToBaseElement = backTaperDefinition.GetEndOffsetRelativeToBaseElemenOption();

            return taper;
        }

        internal override Taper GetAheadTaper()
        {
            TaperDefinition aheadTaperDefinition = GetAheadTaperDefinition();
            Taper taper = aheadTaperDefinition.GetTaper();
            // The ahead offset replaces the taper's own offset here in the same way.
            taper.Offset = (double)this.AheadOffset.Value;
            taper.EndOffsetRelativeToBaseElement = aheadTaperDefinition.GetEndOffsetRelativeToBaseElemenOption();

            return taper;
        }

        private LinearElement CalculateThroughPointSolution(TLCLTFromAnyToAnyConstructor complexConstruct)
        {
            // ThruPoint is dereferenced directly, so this must only be called when the
            // RadiusOrThruPoint entry holds a PointEntry. A RadiusEntry in that slot makes
            // ThruPoint null.
            return Helpers.CalculateTLCLTThroughPointSolution(complexConstruct, m_type.Value, m_sector.Value, this.ThruPoint.PointElement.Coordinates);
        }

        internal CircularArc GetCurveGeometry(LinearElement tgtElement, double radius)
        {
            LinearComplex complex = tgtElement as LinearComplex;
            if (complex == null)
            {
                if (!(tgtElement is CircularArc))
                {
                    return null;
                }
                return tgtElement as CircularArc;
            }

            // Complex with for example taper.
            int index = 0;
            LinearElement[] elements = complex.GetSubLinearElements();
            // A complex with a single component is taken as the arc itself, without checking the
            // taper or transition settings.
            if (elements.Length == 1)
            {
                return elements[0] as CircularArc;
            }
            // The taper is counted only when it is configured and the first component really is a
            // Line. A taper set to zero length can then leave no line, and the index stays at the
            // arc.
            if (m_backTaperDefinition.Value != TaperDefinitionMethod.None && elements[0] is Line)
            {
                index++;
            }

            if (BackTransitionDefinitionMethod.Value != TransitionDefinitionMethod.None)
            {
                TransitionDefinition backTransDef = GetBackTransitionDefinition();
                // A spiral's length depends on the radius passed in, so the radius given here must
                // be the one the geometry was built with, or the index can land on the wrong
                // component.
                if (backTransDef.IsSpiral)
                {
                    if (backTransDef.GetSpiralLength(radius) > 0)
                    {
                        index++;
                    }
                }
                else if (backTransDef.GetCurveLength() > 0)
                {
                    index++;
                }
            }

            // When the component at the computed index is not a CircularArc, for example a NoCurve
            // construction, this returns null rather than throwing.
            return elements[index] as CircularArc;
        }

        private TLCLTFromAnyToAnyConstructor GetTLCLT()
        {
            // The constructor is built from the interval-extended base geometry of both elements,
            // with the current tapers and transitions. It is rebuilt on every call, so it always
            // reflects the current entries.
            return new TLCLTFromAnyToAnyConstructor(this.BackElement.BaseIntervalExtendedGeometry, this.AheadElement.BaseIntervalExtendedGeometry, true)
            {
                BackTaper = this.GetBackTaper(),
                AheadTaper = this.GetAheadTaper(),
                BackTransitionLink = this.GetBackTransition(),
                AheadTransitionLink = this.GetAheadTransition()
            };
        }

        /// <summary>
        /// Updates the rule, to maintain referential integrity when the back tangent entity is reversed direction.
        /// </summary>
        protected override void UpdateOnReversedBackReference()
        {
            // The sector is remapped before the base update runs, so any recomputation the base
            // triggers already sees the sector that matches the reversed back element.
            m_sector.Value = GetReversedSector(true);
            base.UpdateOnReversedBackReference();
        }

        /// <summary>
        /// Updates the rule, to maintain referential integrity when the ahead tangent entity is reversed direction.
        /// </summary>
        protected override void UpdateOnReversedAheadReference()
        {
            // The sector is remapped before the base update runs, so any recomputation the base
            // triggers already sees the sector that matches the reversed ahead element.
            m_sector.Value = GetReversedSector(false);
            base.UpdateOnReversedAheadReference();
        }

        /// <summary>
        /// Gets the updated sector when a reference is reversed. 
        /// As when you switch reference the new sector is the complementary one in 'same' view.
        /// </summary>
        /// <param name="backIsReversed">backIsReversed==true if back reference is reversed, otherwise ahead direction is reversed.</param>
        /// <returns></returns>
        protected TransitionSector GetReversedSector(bool backIsReversed)
        {
            // Each of the eight sectors maps to a different sector for a back reversal and another
            // for an ahead reversal, so the chosen solution keeps the same geometric place once
            // one element's direction flips. The mapping is its own inverse: reversing the same
            // side twice gives back the starting sector. For example,
            // CounterclockwiseAheadToBehind becomes ClockwiseToBehindAndBehind on a back reversal,
            // and that maps back to CounterclockwiseAheadToBehind.
            switch (m_sector.Value)
            {
                case Sector.CounterclockwiseAheadToBehind:
                    return backIsReversed ? Sector.ClockwiseToBehindAndBehind : Sector.CounterclockwiseToBehindAndAhead;

                case Sector.ClockwiseAheadToAhead:
                    return backIsReversed ? Sector.CounterclockwiseAheadAndBehind : Sector.ClockwiseToAheadAndAhead;

                case Sector.CounterclockwiseBehindToBehind:
                    return backIsReversed ? Sector.ClockwiseToAheadAndAhead : Sector.CounterclockwiseAheadAndBehind;

                case Sector.ClockwiseBehindToAhead:
                    return backIsReversed ? Sector.CounterclockwiseToBehindAndAhead : Sector.ClockwiseToBehindAndBehind;

                case Sector.CounterclockwiseToBehindAndAhead:
                    return backIsReversed ? Sector.ClockwiseBehindToAhead : Sector.CounterclockwiseAheadToBehind;

                case Sector.ClockwiseToAheadAndAhead:
                    return backIsReversed ? Sector.CounterclockwiseBehindToBehind : Sector.ClockwiseAheadToAhead;

                case Sector.CounterclockwiseAheadAndBehind:
                    return backIsReversed ? Sector.ClockwiseAheadToAhead : Sector.CounterclockwiseBehindToBehind;

                case Sector.ClockwiseToBehindAndBehind:
                    return backIsReversed ? Sector.CounterclockwiseAheadToBehind : Sector.ClockwiseBehindToAhead;

                default:
                    return m_sector.Value; //won't happen,but keep compiler happy
            }
        }


    }
}
