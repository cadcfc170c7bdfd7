using System;
using System.Linq;
using System.Collections;
using System.Collections.Generic;

using Bentley.GeometryNET;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Solids;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.GraphicalFiltersModel.TMGraphicalFiltersModel;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Solids;
using Bentley.RalmeNo.TerrainModel;
using Bentley.RalmeNo.TerrainModel.ImportExport;
using Bentley.RalmeNo.TerrainModel.Workflows;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.ParametricCell;
using Bentley.TerrainModelNET;
using Bentley.TerrainModelNET.Formats;


namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Base rule for constructions defined by a back and an ahead reference element.
    /// </summary>
    public abstract class BackAndAheadElementsRule : BaseLinElemHorizontalRule, IBackElementRule, IBackAndAheadElementsRule
    {
        // Helper used to extend or trim the back and ahead reference elements.
        [Bentley.RalmeNo.Objects.DoNotCopyAttribute()]
        private TransitionExtendOrTrimHelper m_extendOrTrimHelper;

        private Bentley.RalmeNo.Objects.BoolEntry m_trimBackElement = new Bentley.RalmeNo.Objects.BoolEntry(false);
        private Bentley.RalmeNo.Objects.BoolEntry m_trimAheadElement = new Bentley.RalmeNo.Objects.BoolEntry(false);

        private Bentley.RalmeNo.Objects.IObjectHolder m_backExtenOrTrimfInfoHolder = new Bentley.RalmeNo.Objects.ObjectHolder();
        private Bentley.RalmeNo.Objects.IObjectHolder m_aheadExtenOrTrimfInfoHolder = new Bentley.RalmeNo.Objects.ObjectHolder();
        private Bentley.RalmeNo.Objects.OptionEntry<Bentley.RalmeNo.GeometryModel.TransitionExtendOrTrimElementOption> m_truncateOption = new Bentley.RalmeNo.Objects.OptionEntry<Bentley.RalmeNo.GeometryModel.TransitionExtendOrTrimElementOption>(Bentley.RalmeNo.GeometryModel.TransitionExtendOrTrimElementOption.None);

        private Bentley.RalmeNo.Objects.OptionEntry<Bentley.RalmeNo.LinearGeometry.SpiralType> m_backTransitionSpiralType = new Bentley.RalmeNo.Objects.OptionEntry<Bentley.RalmeNo.LinearGeometry.SpiralType>(Bentley.RalmeNo.LinearGeometry.SpiralType.Clothoid);
        private Bentley.RalmeNo.Objects.OptionEntry<Bentley.RalmeNo.LinearGeometry.SpiralType> m_aheadTransitionSpiralType = new Bentley.RalmeNo.Objects.OptionEntry<Bentley.RalmeNo.LinearGeometry.SpiralType>(Bentley.RalmeNo.LinearGeometry.SpiralType.Clothoid);

        internal BackAndAheadElementsRule()
            :base()
        {
            // The helper reads and writes the rule's own fields through the Accessor. So the
            // holder and truncate option fields must be initialized before this line, which field
            // initializers guarantee.
            m_extendOrTrimHelper = new TransitionExtendOrTrimHelper(new Accessor(this));

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="BackAndAheadElementsRule"/> class.
        /// </summary>
        /// <param name="civilModel">
        /// The civil model to which this rule belongs.
        /// </param>
        /// <param name="backElementReference">
        /// The back element reference. This member specifies a linear entity
        /// such as a Line Element, Arc Element, or Line String Element.
        /// </param>
        /// <param name="backOffset">
        /// The back offset entry.
        /// </param>
        /// <param name="aheadElementReference">
        /// The ahead element reference.  This member specifies a linear entity
        /// such as a Line Element, Arc Element, or Line String Element.
        /// </param>
        /// <param name="aheadOffset">
        /// The ahead offset entry.
        /// </param>
        /// <param name="truncateOption">
        /// The truncate option.
        /// </param>
        /// <param name="constrainedPointEntity2dFactory">
        /// The factory to be used in creating the back element reference.
        /// </param>
        public BackAndAheadElementsRule(Bentley.RalmeNo.Model.CivilModel civilModel,
                                       LinearEntity2d backElementReference,
                                       Bentley.RalmeNo.GeometryModel.OffsetEntry backOffset,
                                       LinearEntity2d aheadElementReference,
                                       Bentley.RalmeNo.GeometryModel.OffsetEntry aheadOffset,
                                       Bentley.RalmeNo.Objects.OptionEntry<TransitionExtendOrTrimElementOption> truncateOption,
                                       Bentley.RalmeNo.GeometryModel.IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel)
        {
            // The constrained points are created at an origin placeholder point and registered
            // under fixed target tags. BackElement and AheadElement look them up again through
            // those tags.
            constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d((int)TargetTag.BackConstrainedPoint,
                                                                           this,
                                                                           backElementReference,
                                                                           new DPoint3d(),
                                                                           true);

            constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d((int)TargetTag.AheadConstrainedPoint,
                                                                            this,
                                                                            aheadElementReference,
                                                                            new DPoint3d(),
                                                                            true);
            // The offsets are stored as shallow copies, so later edits to the entries the caller
            // passed in do not change this rule's stored offsets.
            base.AddEntry((uint)EntryTag.BackOffset,
                          backOffset.ShallowCopy());
            base.AddEntry((uint)EntryTag.AheadOffset,
                          aheadOffset.ShallowCopy());

            // This is created after the offsets are added. When a truncate option is passed, it
            // replaces the one held in m_truncateOption through the Accessor.
            m_extendOrTrimHelper = new TransitionExtendOrTrimHelper(new Accessor(this));
            // A null option leaves the helper's default, which is None because the field is
            // initialized that way.
            if (truncateOption != null)
            {
                m_extendOrTrimHelper.TruncateOption = truncateOption;
            }
        }

        /// <summary>
        /// Gets the back element reference.
        /// </summary>
        /// <value>
        /// The back element reference (so named because it is the last fixed
        /// element on the back side of the transition element).
        /// </value>
        public LinearEntity2d BackElement
        {
            get
            {
                ConstrainedPointEntity2d constrainedPoint = BackElementConstrainedPoint;
                if (constrainedPoint != null)
                {
                    return constrainedPoint.BaseElement;
                }
                return null;
            }
        }

        /// <summary>
        /// Gets the ahead element reference.
        /// </summary>
        /// <value>
        /// The ahead element reference (so named because it is the first fixed
        /// element on the ahead side of the transition element).
        /// </value>
        public LinearEntity2d AheadElement
        {
            get
            {
                ConstrainedPointEntity2d constrainedPoint = AheadElementConstrainedPoint;
                if (constrainedPoint != null)
                {
                    return constrainedPoint.BaseElement;
                }
                return null;
            }
        }

        /// <summary>
        /// Gets the back element reference constrained point.
        /// </summary>
        /// <value>
        /// The back element reference constrained point.
        /// </value>
        public Bentley.RalmeNo.GeometryModel.ConstrainedPointEntity2d BackElementConstrainedPoint
        {
            get
            {
                return GetContrainedPoint((int)TargetTag.BackConstrainedPoint);
            }
        }

        /// <summary>
        /// Gets the ahead element reference constrained point.
        /// </summary>
        /// <value>
        /// The ahead element reference constrained point.
        /// </value>
        public Bentley.RalmeNo.GeometryModel.ConstrainedPointEntity2d AheadElementConstrainedPoint
        {
            get
            {
                return GetContrainedPoint((int)TargetTag.AheadConstrainedPoint);
            }
        }

        /// <summary>
        /// Gets the back offset entry.
        /// </summary>
        /// <value>
        /// The back offset entry.
        /// </value>
        public Bentley.RalmeNo.GeometryModel.OffsetEntry BackOffset
        {
            get
            {
                return (Bentley.RalmeNo.GeometryModel.OffsetEntry)GetEntry((uint)EntryTag.BackOffset);
            }
        }

        /// <summary>
        /// Gets the ahead offset entry.
        /// </summary>
        /// <value>
        /// The ahead offset entry.
        /// </value>
        public Bentley.RalmeNo.GeometryModel.OffsetEntry AheadOffset
        {
            get
            {
                return (Bentley.RalmeNo.GeometryModel.OffsetEntry)GetEntry((uint)EntryTag.AheadOffset);
            }
        }

        /// <summary>
        /// If true, specifies that the back element should be trimmed.
        /// </summary>
        /// <value>
        /// The flag indicating whether back element should be trimmed.
        /// </value>
        public Bentley.RalmeNo.Objects.BoolEntry isExtendOrTrimBackElement
        {
            get
            {
                // A new BoolEntry is built on every read from the helper's current state. A caller
                // that changes the returned entry does not change whether the element is trimmed.
                m_trimBackElement = new Bentley.RalmeNo.Objects.BoolEntry(m_extendOrTrimHelper.IsExtendOrTrimBackElement);
                return m_trimBackElement;
            }
        }

        /// <summary>
        /// If true, specifies that the ahead element should be trimmed.
        /// </summary>
        /// <value>
        /// The flag indicating whether ahead element should be trimmed.
        /// </value>
        public Bentley.RalmeNo.Objects.BoolEntry isExtendOrTrimAheadElement
        {
            get
            {
                // This is rebuilt on every read, in the same way as the back flag.
                m_trimAheadElement = new Bentley.RalmeNo.Objects.BoolEntry(m_extendOrTrimHelper.IsExtendOrTrimAheadElement);
                return m_trimAheadElement;
            }
        }

        /// <summary>
        /// Gets or sets the truncate option.
        /// </summary>
        /// <value>
        /// The truncation option.
        /// </value>
        public Bentley.RalmeNo.Objects.OptionEntry<TransitionExtendOrTrimElementOption> TruncateOption
        {
            get
            {
                return m_extendOrTrimHelper.TruncateOption;
            }

            set
            {
                m_extendOrTrimHelper.TruncateOption = value;
            }
        }

        /// <summary>
        /// Gets the reference component snap point for back element reference line
        /// string.
        /// </summary>
        /// <returns>
        /// The snap point corresponding to the force-to segment of the back
        /// element reference line string.
        /// </returns>
        public PointEntry BackComponentSnapPoint
        {
            get
            {
                return GetEntry((uint)EntryTag.BackComponentSnapPoint) as PointEntry;
            }
        }

        /// <summary>
        /// Gets the reference component snap point for ahead element reference
        /// line string.
        /// </summary>
        /// <returns>
        /// The snap point corresponding to the force-to segment of the ahead
        /// element reference line string.
        /// </returns>
        public PointEntry AheadComponentSnapPoint
        {
            get
            {
                return GetEntry((uint)EntryTag.AheadComponentSnapPoint) as PointEntry;
            }
        }

        /// <summary>
        /// Gets or sets back element spiral type, Clothoid or Bloss.
        /// </summary>
        /// <value>
        /// The type of the back element's spiral.
        /// </value>
        internal Bentley.RalmeNo.Objects.OptionEntry<Bentley.RalmeNo.LinearGeometry.SpiralType> BackTransitionSpiralType
        {
            get
            {
                return m_backTransitionSpiralType;
            }

            set
            {
                m_backTransitionSpiralType = value;
            }
        }

        /// <summary>
        /// Gets or sets ahead element spiral type, Clothoid or Bloss.
        /// </summary>
        /// <value>
        /// The type of the ahead element's spiral.
        /// </value>
        internal Bentley.RalmeNo.Objects.OptionEntry<Bentley.RalmeNo.LinearGeometry.SpiralType> AheadTransitionSpiralType
        {
            get
            {
                return m_aheadTransitionSpiralType;
            }

            set
            {
                m_aheadTransitionSpiralType = value;
            }
        }

        /// <summary>
        /// Gets or sets the holder of the interval marker definition associated
        /// with back element for trim/extention.
        /// </summary>
        /// <value>
        /// The interval marker definition holder for back element.
        /// </value>
        internal virtual Bentley.RalmeNo.Objects.IObjectHolder BackIMDnHolder
        {
            get
            {
                return m_backExtenOrTrimfInfoHolder;
            }
            set
            {
                m_backExtenOrTrimfInfoHolder = value;
            }
        }

        /// <summary>
        /// Gets or sets the holder of the interval marker definition associated
        /// with ahead element for trim/extention.
        /// </summary>
        /// <value>
        /// The interval marker definition holder for ahead element.
        /// </value>
        internal virtual Bentley.RalmeNo.Objects.IObjectHolder AheadIMDnHolder
        {
            get
            {
                return m_aheadExtenOrTrimfInfoHolder;
            }
            set
            {
                m_aheadExtenOrTrimfInfoHolder = value;
            }
        }

        /// <summary>
        /// Gets or sets the back interval marker definition holder.
        /// </summary>
        /// <value>
        /// The back interval marker definition holder.
        /// </value>
        internal Bentley.RalmeNo.Objects.IObjectHolder BackIntervalMarkerDefinitionHolder
        {
            get
            {
                return m_extendOrTrimHelper.BackIntervalMarkerDefinitionHolder;
            }
            set
            {
                m_extendOrTrimHelper.BackIntervalMarkerDefinitionHolder = value;
            }
        }

        /// <summary>
        /// Gets or sets the ahead interval marker definition holder.
        /// </summary>
        /// <value>
        /// The ahead interval marker definition holder.
        /// </value>
        internal Bentley.RalmeNo.Objects.IObjectHolder AheadIntervalMarkerDefinitionHolder
        {
            get
            {
                return m_extendOrTrimHelper.AheadIntervalMarkerDefinitionHolder;
            }
            set
            {
                m_extendOrTrimHelper.AheadIntervalMarkerDefinitionHolder = value;
            }
        }

        /// <summary>
        /// This method returns the interval marker definition associated with
        /// back element.
        /// </summary>
        /// <returns>
        /// <see cref="IntervalMarkerDefinition"/> back element. It returns null
        /// if it is not available.
        /// </returns>
        public IntervalMarkerDefinition GetBackElementIntervalMarkerDefinition()
        {
            return m_extendOrTrimHelper.GetBackElementIntervalMarkerDefinition();
        }

        /// <summary>
        /// This method returns the interval marker definition associated with
        /// ahead element.
        /// </summary>
        /// <returns>
        /// <see cref="IntervalMarkerDefinition"/> ahead element. It returns null
        /// if it is not available.
        /// </returns>
        public IntervalMarkerDefinition GetAheadElementIntervalMarkerDefinition()
        {
            return m_extendOrTrimHelper.GetAheadElementIntervalMarkerDefinition();
        }

        /// <summary>
        /// Gets or sets the type of ahead element extention : DesignValue, SpeedValue etc.
        /// </summary>
        /// <value>
        /// The type of extend.
        /// </value>
        internal ExtendType AheadExtendType
        {
            get
            {
                return m_extendOrTrimHelper.AheadExtendType;
            }
            set
            {
                m_extendOrTrimHelper.AheadExtendType = value;
            }
        }

        /// <summary>
        /// Gets or sets the type of back element extension : DesignValue, SpeedValue etc.
        /// </summary>
        /// <value>
        /// The type of extend.
        /// </value>
        internal ExtendType BackExtendType
        {
            get
            {
                return m_extendOrTrimHelper.BackExtendType;
            }
            set
            {
                m_extendOrTrimHelper.BackExtendType = value;
            }
        }

        /// <summary>
        /// Returns the rule interest associated with back element interval
        /// marker definition.
        /// </summary>
        /// <value>
        /// The back element interval marker definition rule interest.
        /// </value>
        internal IntervalMarkerDefinitionRuleInterest BackIntervalMarkerDefinitionRuleInterest
        {
            get 
            {
                return m_extendOrTrimHelper.BackIntervalMarkerDefinitionRuleInterest;
            }
        }

        /// <summary>
        /// Returns the rule interest asociated with ahead element interval
        /// marker definition.
        /// </summary>
        /// <value>
        /// The ahead element interval marker definition rule interest.
        /// </value>
        internal IntervalMarkerDefinitionRuleInterest AheadIntervalMarkerDefinitionRuleInterest
        {
            get 
            {
                return m_extendOrTrimHelper.AheadIntervalMarkerDefinitionRuleInterest;
            }
        }

        /// <summary>
        /// Sets the reference component snap point for back element reference
        /// line string.
        /// </summary>
        /// <param name="point">
        /// The snap point corresponding to the force-to segment of the back
        /// element reference line string.
        /// </param>
        public void SetBackComponentSnapPoint(
                Bentley.RalmeNo.GeometryModel.PointEntry point)
        {
            Entry storedPoint = GetEntry((uint)EntryTag.BackComponentSnapPoint);
            // There are three cases. If nothing is stored, the point is added. If null is passed,
            // the stored point is removed. If a different instance is passed, it is replaced.
            // Passing null when nothing is stored does nothing.
            if (storedPoint == null && point != null)
            {
                AddEntry((uint)EntryTag.BackComponentSnapPoint,
                         point.ShallowCopy());
            }
            else if (storedPoint != null && point == null)
            {
                RemoveEntry((uint)EntryTag.BackComponentSnapPoint,
                            storedPoint);
            }
            else if (storedPoint != null && point != null && (storedPoint != point))
            {
                ReplaceEntry((uint)EntryTag.BackComponentSnapPoint,
                             storedPoint,
                             point.ShallowCopy());
            }
        }

        /// <summary>
        /// Sets the reference component snap point for ahead element reference
        /// line string.
        /// </summary>
        /// <param name="point">
        /// The snap point corresponding to the force-to segment of the ahead
        /// element reference line string.
        /// </param>
        public void SetAheadComponentSnapPoint(
                Bentley.RalmeNo.GeometryModel.PointEntry point)
        {
            Entry storedPoint = GetEntry((uint)EntryTag.AheadComponentSnapPoint);
            if (storedPoint == null && point != null)
            {
                AddEntry((uint)EntryTag.AheadComponentSnapPoint,
                         point.ShallowCopy());
            }
            else if (storedPoint != null && point == null)
            {
                RemoveEntry((uint)EntryTag.AheadComponentSnapPoint,
                            storedPoint);
            }
            else if (storedPoint != null && point != null && (storedPoint != point))
            {
                ReplaceEntry((uint)EntryTag.AheadComponentSnapPoint,
                             storedPoint,
                             point.ShallowCopy());
            }
        }

        /// <summary>
        /// Gets the back linear element to be used 
        /// </summary>
        /// <value>
        /// The back linear element.
        /// </value>
        internal Bentley.RalmeNo.LinearGeometry.LinearElement BackLinearElement
        {
            get
            {
                // When the reference is a complex with exactly one sub element, that single
                // element is returned instead of the complex. Complexes with more sub elements are
                // returned unchanged.
                Bentley.RalmeNo.LinearGeometry.LinearElement referenceLinearElement = BackElementRule.DetermineReferenceLinearElement(BackElement, BackComponentSnapPoint);

                Bentley.RalmeNo.LinearGeometry.LinearComplex referenceLinearComplex = referenceLinearElement as Bentley.RalmeNo.LinearGeometry.LinearComplex;
                if (referenceLinearComplex != null)
                {
                    if (referenceLinearComplex.GetSubLinearElements().Length == 1)
                    {
                        return referenceLinearComplex.GetSubLinearElements()[0];
                    }
                }

                return referenceLinearElement;
            }
        }

        /// <summary>
        /// Gets the ahead linear element.
        /// </summary>
        /// <value>
        /// The ahead linear element.
        /// </value>
        internal Bentley.RalmeNo.LinearGeometry.LinearElement AheadLinearElement
        {
            get
            {
                // This resolves the ahead element using the shared BackElementRule helper,
                // together with the ahead snap point.
                Bentley.RalmeNo.LinearGeometry.LinearElement referenceLinearElement = BackElementRule.DetermineReferenceLinearElement(AheadElement, AheadComponentSnapPoint);

                Bentley.RalmeNo.LinearGeometry.LinearComplex referenceLinearComplex = referenceLinearElement as Bentley.RalmeNo.LinearGeometry.LinearComplex;
                if (referenceLinearComplex != null)
                {
                    if (referenceLinearComplex.GetSubLinearElements().Length == 1)
                    {
                        return referenceLinearComplex.GetSubLinearElements()[0];
                    }
                }

                return referenceLinearElement;
            }
        }

        /// <summary>
        /// Sets the truncate option.
        /// </summary>
        /// <param name="truncateOption">The truncation option.</param>
        public void SetTruncateOption(Bentley.RalmeNo.Objects.OptionEntry<TransitionExtendOrTrimElementOption> truncateOption)
        {
            m_extendOrTrimHelper.SetTruncateOption(truncateOption);
        }

        /// <summary>
        /// Creates trim IDnef rule for the back element.
        /// </summary>
        /// <param name="isTrimmed">The flag indicating whether the back element should be trimmed.</param>
        /// <returns>
        /// Back element <see cref="IntervalDefinitionRule"/>
        /// </returns>
        public IntervalDefinitionRule SetBackElementExtendOrTrimRule(bool isTrimmed)
        {
            return m_extendOrTrimHelper.SetBackElementExtendOrTrimRule(CivilModel,
                                                                     isTrimmed,
                                                                     TargetLinearEntity,
                                                                     BackElement,
                                                                     true);
        }

        /// <summary>
        /// Creates trim IDnef rule for the back element.
        /// </summary>
        /// <returns>
        /// Back element <see cref="IntervalDefinitionRule"/>
        /// </returns>
        public IntervalDefinitionRule SetBackElementExtendOrTrimRule()
        {
            // This rebuilds the rule using the helper's current back trim flag instead of a value
            // passed in by the caller.
            return m_extendOrTrimHelper.SetBackElementExtendOrTrimRule(CivilModel,
                                                                     m_extendOrTrimHelper.IsExtendOrTrimBackElement,
                                                                     TargetLinearEntity,
                                                                     BackElement,
                                                                     true);
        }

        /// <summary> 
        /// Creates trim/extend IDnef rule for the back element.
        /// </summary>
        /// <remarks>
        /// Usually, truncation or extension is needed if there is a mismatch between the calculated
        /// transition linear element arc length and port-to-port arc length. Instead of comparing these
        /// two it is better and easier to call this method after modifying backOffset or backcomponentsnapPoint values.
        /// </remarks>
        /// <returns>
        /// Back element <see cref="IntervalDefinitionRule"/>.
        /// </returns>
        public IntervalDefinitionRule ForceBackElementExtendOrTrimRule()
        {
            return m_extendOrTrimHelper.ForceBackElementExtendOrTrimRule(CivilModel, TargetLinearEntity, BackElement);
        }

        /// <summary>
        /// Creates trim IDnef rule for the ahead element.
        /// </summary>
        /// <param name="isTrimmed">The flag indicating whether the ahead element should be trimmed.</param>
        /// <returns>
        /// Ahead element <see cref="IntervalDefinitionRule"/>
        /// </returns>
        public IntervalDefinitionRule SetAheadElementExtendOrTrimRule(bool isTrimmed)
        {
            return m_extendOrTrimHelper.SetAheadElementExtendOrTrimRule(CivilModel,
                                                                       isTrimmed,
                                                                       TargetLinearEntity,
                                                                       AheadElement,
                                                                       true);
        }

        /// <summary>
        /// Creates trim IDnef rule for the ahead element.
        /// </summary>
        /// <returns>
        /// Ahead element <see cref="IntervalDefinitionRule"/>.
        /// </returns>
        public IntervalDefinitionRule SetAheadElementExtendOrTrimRule()
        {
            // This rebuilds the rule using the helper's current ahead trim flag.
            return m_extendOrTrimHelper.SetAheadElementExtendOrTrimRule(CivilModel,
                                                                       m_extendOrTrimHelper.IsExtendOrTrimAheadElement,
                                                                       TargetLinearEntity,
                                                                       AheadElement,
                                                                       true);
        }

        /// <summary> 
        /// Creates trim/extend IDnef rule for the ahead element.
        /// </summary>
        /// <remarks>
        /// Usually, truncation or extension is needed if there is a mismatch between the calculated
        /// transition linear element arc length and port-to-port arc length. Instead of comparing these
        /// two it is better and easier to call this method after modifying aheadOffset or aheadcomponentsnapPoint values.
        /// </remarks>
        /// <returns>
        /// Ahead element <see cref="IntervalDefinitionRule"/>.
        /// </returns>
        public IntervalDefinitionRule ForceAheadElementExtendOrTrimRule()
        {
            return m_extendOrTrimHelper.ForceAheadElementExtendOrTrimRule(CivilModel, TargetLinearEntity, AheadElement);
        }

        /// <summary>
        /// Changes back element reference.
        /// </summary>
        /// <param name="newBackElement">New back element reference.</param>
        public void SetBackElement(LinearEntity2d newBackElement)
        {
            // This throws if the back constrained point has not been created. If the element is
            // the same one, nothing is rebuilt.
            if (BackElementConstrainedPoint.BaseElement == newBackElement)
            {
                return;
            }

            // A new constrained point is only created when the existing point lives in a
            // TwoDSpace. Otherwise the call returns without doing anything and the old reference
            // is kept.
            TwoDSpace geomSpace = BackElementConstrainedPoint.GeometricSpace as TwoDSpace;
            if (geomSpace != null)
            {
                geomSpace.GetConstrainedPointEntity2dFactory().
                    CreateConstrainedPointEntity2d((int)TargetTag.BackConstrainedPoint,
                                                    this,
                                                    newBackElement,
                                                    new DPoint3d(),
                                                    true);
            }
        }

        /// <summary>
        ///  Sets the back element and forces update.
        /// </summary>
        /// <param name="newBackElement">The new back element reference.</param>
        public void SetBackElementAndForceUpdate(LinearEntity2d newBackElement)
        {
            SetBackElement(newBackElement);
            // The geometry is recomputed right away, instead of waiting for the next evaluation.
            UpdateGeometry();
        }

        /// <summary>
        /// Changes ahead element reference.
        /// </summary>
        /// <param name="newAheadElement">New ahead element reference.</param>
        public void SetAheadElement(LinearEntity2d newAheadElement)
        {
            // Same as before, nothing to do.
            if (AheadElementConstrainedPoint.BaseElement == newAheadElement)
            {
                return;
            }

            TwoDSpace geomSpace = AheadElementConstrainedPoint.GeometricSpace as TwoDSpace;
            if (geomSpace != null)
            {
                geomSpace.GetConstrainedPointEntity2dFactory().
                    CreateConstrainedPointEntity2d((int)TargetTag.AheadConstrainedPoint,
                                                    this,
                                                    newAheadElement,
                                                    new DPoint3d(),
                                                    true);
            }
        }

        /// <summary>
        ///  Sets the ahead element and forces update.
        /// </summary>
        /// <param name="newAheadElement">The new ahead element reference.</param>
        public void SetAheadElementAndForceUpdate(LinearEntity2d newAheadElement)
        {
            SetAheadElement(newAheadElement);
            UpdateGeometry();
        }

        protected override IEnumerable<Bentley.RalmeNo.Model.Entity> SynchronizableInterest
        {
            get
            {
                // The base interests are yielded first. Then both reference elements are added, so
                // that changes to either neighbour cause this rule to be synchronized.
                foreach (Bentley.RalmeNo.Model.Entity entity in base.SynchronizableInterest)
                {
                    yield return entity;
                }

                if (BackElementConstrainedPoint != null)
                {
                    yield return BackElementConstrainedPoint.BaseElement;
                }
                if (AheadElementConstrainedPoint != null)
                {
                    yield return AheadElementConstrainedPoint.BaseElement;
                }
            }
        }

        /// <summary>
        /// A value indicating whether the graph should be traversed in the reverse
        /// direction relative to the target object. 
        /// </summary>
        public virtual bool IsReversed
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Creates trim/extention rule interest for back element.
        /// </summary>
        /// <returns></returns>
        private IntervalMarkerDefinitionRuleInterest SetBackElementExtendOrTrimRuleInterest()
        {
            return m_extendOrTrimHelper.SetBackElementExtendOrTrimRuleInterest(CivilModel,
                                                                              TargetLinearEntity,
                                                                              BackElement);
        }

        /// <summary>
        /// Creates trim/extention rule interest for ahead element.
        /// </summary>
        /// <returns></returns>
        private IntervalMarkerDefinitionRuleInterest SetAheadElementExtendOrTrimRuleInterest()
        {
            return m_extendOrTrimHelper.SetAheadElementExtendOrTrimRuleInterest(CivilModel,
                                                                              TargetLinearEntity,
                                                                              AheadElement);
        }       

        /// <summary>
        /// Implementation of the <see
        /// cref="GeometricEntityReferencingRule.GetLinear2dReferenceInterest"/>
        /// method.
        /// </summary>
        /// <param name="entity">
        /// The geometric entity being sought by the recipient of a call to <see
        /// cref="Entity.Synchronize"/>.
        /// </param>
        /// <returns>
        /// The desired reference interest for the current synchronization session.
        /// </returns>
        protected override GeometricEntityReferencingRule.Linear2dReferenceInterest
            GetLinear2dReferenceInterest(LinearEntity2d entity)
        {
            // The back and ahead references only need their base geometry. Everything else falls
            // back to the interest chosen by the base rule.
            if (entity == BackElement || entity == AheadElement)
            {
                return GeometricEntityReferencingRule.Linear2dReferenceInterest.BaseGeometryOnly;
            }

            return base.GetLinear2dReferenceInterest(entity);
        }

        /// <summary>
        /// Clears the status messages from the previous run.
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="changeEvents"></param>
        /// <returns></returns>
        protected override TargetEvaluationStatus OnPreEvaluation(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
        {
            // Stale error statuses are cleared before every evaluation, and evaluation is always
            // accepted.
            ClearErrorMessages();
            return TargetEvaluationStatus.Accepted;
        }

        protected override void OnPostEvaluation(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
        {
            // Post evaluation only adjusts the trim/extend rules when there is an object space to
            // persist into and the target linear entity exists and is valid. Otherwise the
            // existing rules are left as they are.
            if (null == objectSpace)
            {
                return;
            }

            if (null == TargetLinearEntity)
            {
                return;
            }

            if (TargetLinearEntity.State != State.Valid)
            {
                return;
            }

            // The interest objects held before this evaluation are captured first. The
            // Set...RuleInterest calls below may put new ones in the holders, and the comparison
            // needs the old values.
            IntervalMarkerDefinitionRuleInterest existingBackIMDnRuleInterest = BackIntervalMarkerDefinitionHolder.ObjectReference as IntervalMarkerDefinitionRuleInterest;
            IntervalMarkerDefinitionRuleInterest existingAheadIMDnRuleInterest = AheadIntervalMarkerDefinitionHolder.ObjectReference as IntervalMarkerDefinitionRuleInterest;

            IntervalMarkerDefinitionRuleInterest backElementExtendOrTrimRuleInterest = SetBackElementExtendOrTrimRuleInterest();
            IntervalMarkerDefinitionRuleInterest aheadElementExtendOrTrimRuleInterest = SetAheadElementExtendOrTrimRuleInterest();

            // The rule is only persisted when the interest is new, meaning it differs by reference
            // from the one held before. This keeps an unchanged trim/extend rule from being
            // written again on every evaluation.
            if (backElementExtendOrTrimRuleInterest != null && (backElementExtendOrTrimRuleInterest != existingBackIMDnRuleInterest))
            {
                objectSpace.PersistChanges(backElementExtendOrTrimRuleInterest.GetRule());
            }
            if (aheadElementExtendOrTrimRuleInterest != null && (aheadElementExtendOrTrimRuleInterest != existingAheadIMDnRuleInterest))
            {
                objectSpace.PersistChanges(aheadElementExtendOrTrimRuleInterest.GetRule());
            }

            // When no trim/extend interest is wanted any more but one existed, it is marked for
            // deletion and persisted. Without this, a trim would stay on the neighbouring element
            // after truncation is turned off.
            if (backElementExtendOrTrimRuleInterest == null && existingBackIMDnRuleInterest != null)
            {
                objectSpace.MarkForDeletion(existingBackIMDnRuleInterest);
                objectSpace.PersistChanges(existingBackIMDnRuleInterest);
            }
            if (aheadElementExtendOrTrimRuleInterest == null && existingAheadIMDnRuleInterest != null)
            {
                objectSpace.MarkForDeletion(existingAheadIMDnRuleInterest);
                objectSpace.PersistChanges(existingAheadIMDnRuleInterest);
            }
        }

        /// <summary>
        /// Clears the error messages from object status list.
        /// </summary>
        private void ClearErrorMessages()
        {

            // Every ErrorTag value is removed, so a status that was logged on an earlier run does
            // not persist once the condition has cleared.
            Array errorTags = Enum.GetValues(typeof(ErrorTag));

            for (int errorTagCounter = 0; errorTagCounter < errorTags.Length; ++errorTagCounter)
            {
                ErrorTag currentErrorTag = (ErrorTag)errorTags.GetValue(errorTagCounter);
                RemoveObjectStatus((uint)currentErrorTag);
            }
        }

        /// <summary>
        /// Logs the error message corresponding to the enum passed at the specified location.
        /// </summary>
        /// <param name="messageCode"></param>
        /// <param name="locationPoint"></param>
        protected void LogErrorMessage(ErrorTag messageCode, DPoint3d locationPoint)
        {
            string title = "Model Geometry";
            string type = "Error";
            string detailDescription = null;
            string rejectionReason = null;

            Bentley.RalmeNo.Model.ObjectStatusCategory.ObjectStatusCategoryType category = Bentley.RalmeNo.Model.ObjectStatusCategory.ObjectStatusCategoryType.ConstructionRejected;

            // Only RangeRatioBeyondLimit gets a reason and a detailed message. Any other code is
            // logged with null texts, but still under ConstructionRejected.
            if (ErrorTag.RangeRatioBeyondLimit == messageCode)
            {
                category = Bentley.RalmeNo.Model.ObjectStatusCategory.ObjectStatusCategoryType.ConstructionRejected;
                rejectionReason = GetShortErrorMessage(messageCode);
                detailDescription = GetLongErrorMessage(messageCode);
            }

            // A status is only added when there is a target entity, because it is attached to the
            // target's geometric space.
            if (TargetLinearEntity != null)
            {
                AddGeometricObjectStatus(title,
                                         category,
                                         (uint)messageCode,
                                         type,
                                         rejectionReason,
                                         detailDescription,
                                         locationPoint,
                                         TargetLinearEntity.GeometricSpace);
            }
        }

        /// <summary>
        /// Selects and gets the related short description string, corresponding to the enum code passed.
        /// </summary>
        /// <param name="messageCode">The message code.</param>
        /// <returns></returns>
        private string GetShortErrorMessage(ErrorTag messageCode)
        {
            if (ErrorTag.RangeRatioBeyondLimit == messageCode)
            {
                return StringLocalizer.Instance.GetLocalizedString("ConstructionRejected");
            }

            // Any code other than RangeRatioBeyondLimit falls back to the generic log message.
            return StringLocalizer.Instance.GetLocalizedString("LogError_LongMessage");

        }

        /// <summary>
        /// Selects and gets the related long description string, corresponding to the enum code passed.
        /// </summary>
        /// <param name="messageCode">The message code.</param>
        /// <returns></returns>
        private string GetLongErrorMessage(ErrorTag messageCode)
        {
            if (ErrorTag.RangeRatioBeyondLimit == messageCode)
            {
                return StringLocalizer.Instance.GetLocalizedString("ConstructionRejected_RangeOfSolutionBeyondAuthorizedLimits");
            }

            return StringLocalizer.Instance.GetLocalizedString("LogError_LongMessage");

        }

        /// <summary>
        /// Sets the ahead element.
        /// </summary>
        /// <param name="newAheadElement"></param>
        /// <param name="reverse"></param>
        public void SetAheadElement(LinearEntity2d newAheadElement, bool reverse)
        {
            this.SetAheadElement(newAheadElement);
            // The reference is changed first, so the side flip is applied to the offset of the new
            // element.
            if (reverse)
            {
                UpdateOnReversedAheadReference();
            }
        }

        /// <summary>
        /// Sets the TruncateAheadElement option.
        /// </summary>
        /// <param name="isTruncated">if set to <c>true</c> [is truncated].</param>
        public void SetTruncateAheadElement(bool isTruncated)
        {
            if (isTruncated)
            {
                // These branches treat the option as two flags, back and ahead. Turning ahead on
                // with Back or Both gives Both, and turning it off from Both gives Back. Other values are
                // set straight to Ahead or None.
                if (m_extendOrTrimHelper.TruncateOption.Value== TransitionExtendOrTrimElementOption.Back ||
                    m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Both)
                {
                    m_extendOrTrimHelper.TruncateOption.Value = TransitionExtendOrTrimElementOption.Both;
                    return;
                }

                m_extendOrTrimHelper.TruncateOption.Value = TransitionExtendOrTrimElementOption.Ahead;
                return;
            }
            else
            {
                if (m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Both)
                {
                    m_extendOrTrimHelper.TruncateOption.Value = TransitionExtendOrTrimElementOption.Back;
                    return;
                }

                // If truncation is turned off while the value is already Back or None, the value
                // is left unchanged.
                if (m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Ahead)
                {
                    m_extendOrTrimHelper.TruncateOption.Value = TransitionExtendOrTrimElementOption.None;
                }
            }
        }

        /// <summary>
        /// Gets the ahead element interval tag.
        /// </summary>
        /// <returns></returns>
        public int GetAheadElementIntervalTag()
        {
            // This dereferences the definition without checking it, even though
            // GetAheadElementIntervalMarkerDefinition is documented as able to return null.
            return this.GetAheadElementIntervalMarkerDefinition().IntervalTag;
        }

        /// <summary>
        /// Sets the back element.
        /// </summary>
        /// <param name="newBackElement"></param>
        /// <param name="reverse"></param>
        public void SetBackElement(LinearEntity2d newBackElement, bool reverse)
        {
            this.SetBackElement(newBackElement);
            if (reverse)
            {
                UpdateOnReversedBackReference();
            }
        }

        /// <summary>
        /// Updates necessary parameters when SetBackElement is reversed
        /// </summary>
        protected virtual void UpdateOnReversedBackReference()
        {
            // Reversing the reference direction swaps which side the offset lies on. Any value
            // other than LeftHand becomes LeftHand.
            if (this.BackOffset.Side == Bentley.RalmeNo.Geometry.Side.Left)
            {
                this.BackOffset.Side = Bentley.RalmeNo.Geometry.Side.Right;
            }
            else
            {
                this.BackOffset.Side = Bentley.RalmeNo.Geometry.Side.Left;
            }
        }

        /// <summary>
        /// Updates various entries when SetAheadReference is done in mirror order
        /// </summary>
        protected virtual void UpdateOnReversedAheadReference()
        {
            // This flips the ahead offset side in the same way as the back one. Any value other
            // than LeftHand becomes LeftHand.
            if (this.AheadOffset.Side == Bentley.RalmeNo.Geometry.Side.Left)
            {
                this.AheadOffset.Side = Bentley.RalmeNo.Geometry.Side.Right;
            }
            else
            {
                this.AheadOffset.Side = Bentley.RalmeNo.Geometry.Side.Left;
            }
        }

        /// <summary>
        /// Gets the truncate ahead element.
        /// </summary>
        /// <returns></returns>
        public bool GetTruncateAheadElement()
        {
            return (m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Ahead) ||
                (m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Both);
        }

        /// <summary>
        /// Sets the TruncateBackElement option.
        /// </summary>
        /// <param name="isTruncated">if set to <c>true</c> [is truncated].</param>
        public void SetTruncateBackElement(bool isTruncated)
        {
            if (isTruncated)
            {
                // This mirrors SetTruncateAheadElement. Turning back on with Ahead or Both gives Both, and
                // turning it off from Both gives Ahead.
                if (m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Ahead ||
                    m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Both)
                {
                    m_extendOrTrimHelper.TruncateOption.Value  = TransitionExtendOrTrimElementOption.Both;
                    return;
                }

                m_extendOrTrimHelper.TruncateOption.Value = TransitionExtendOrTrimElementOption.Back;
                return;
            }
            else
            {
                if (m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Both)
                {
                    m_extendOrTrimHelper.TruncateOption.Value = TransitionExtendOrTrimElementOption.Ahead;
                    return;
                }

                if (m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Back)
                {
                    m_extendOrTrimHelper.TruncateOption.Value = TransitionExtendOrTrimElementOption.None;
                }
            }
        }

        /// <summary>
        /// Gets the back element interval tag.
        /// </summary>
        /// <returns></returns>
        public int GetBackElementIntervalTag()
        {
            // This dereferences the definition without checking it, even though
            // GetBackElementIntervalMarkerDefinition is documented as able to return null.
            return this.GetBackElementIntervalMarkerDefinition().IntervalTag;
        }

        /// <summary>
        /// Gets the truncate back element.
        /// </summary>
        /// <returns></returns>
        public bool GetTruncateBackElement()
        {
            return (m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Back) ||
                (m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Both);
        }

        /// <summary>
        /// Swaps the back reference to new back reference specified.
        /// </summary>
        /// <param name="objectSpace">The object tracker.</param>
        /// <param name="newBackElement">The new back element.</param>
        /// <param name="reverse">if set to <c>true</c> [reverse].</param>
        /// <returns></returns>
        public int SwapToNewBackReference(Bentley.RalmeNo.Objects.IObjectTracker objectSpace, LinearEntity2d newBackElement, bool reverse)
        {
            return BackElementRule.SwapToNewReference(objectSpace, this, newBackElement, reverse);
        }

        /// <summary>
        /// Swaps the ahead reference to new ahead reference specified.
        /// </summary>
        /// <param name="objectSpace">The object tracker.</param>
        /// <param name="newAheadElement">The new ahead element.</param>
        /// <param name="reverse">if set to <c>true</c> [reverse].</param>
        /// <returns></returns>
        public int SwapToNewAheadReference(Bentley.RalmeNo.Objects.IObjectTracker objectSpace, LinearEntity2d newAheadElement, bool reverse)
        {
            // Returns int.MinValue unless the ahead element was set to be truncated before the
            // swap; callers can use that value to tell that no interval marker definition was
            // created.
            int aheadElementIntervalTag = int.MinValue;
            bool truncateAheadElement = GetTruncateAheadElement();
            // Truncation is switched off before the reference changes, so that the interval rule
            // tied to the old ahead element is not carried over to the new one. It is rebuilt
            // below against the new element.
            SetTruncateAheadElement(false);
            SetAheadElement(newAheadElement, reverse);
            // The reference change is persisted before the trim rule is created, so the rule is
            // built against the new ahead element rather than the old one.
            objectSpace.PersistChanges(this);
            if (truncateAheadElement)
            {
                IntervalDefinitionRule rule = this.SetAheadElementExtendOrTrimRule(true);
                if (rule != null)
                {
                    objectSpace.PersistChanges(rule);
                }
                // This dereferences the interval marker definition directly. It relies on
                // SetAheadElementExtendOrTrimRule(true) having produced one, even when the
                // returned rule was null.
                aheadElementIntervalTag = this.GetAheadElementIntervalTag();
            }
            return aheadElementIntervalTag;
        }

        /// <summary>
        /// Property to check if rule is target reversed.
        /// </summary>
        /// <value>
        /// True, if target is reversed.
        /// </value>
        public bool IsTargetConnectingReverseToBackElement
        {
            get
            {
                return false;
            }
        }

        #region Accessor class

        /// <summary>
        /// Gives the extend or trim helper access to the values stored in the rule.
        /// </summary>
        private class Accessor : TransitionInstanceAccessor
        {
            /// <summary>
            /// /  Class for accessing the incomplete information from the transition element.
            /// </summary>
            /// <param name="rule"></param>
            public Accessor(BackAndAheadElementsRule rule)
            {
                m_rule = rule;
            }

            public override Bentley.RalmeNo.Objects.IObjectHolder BackExtenOrTrimfInfoHolder
            {
                get
                {
                    return m_rule.m_backExtenOrTrimfInfoHolder;
                }
                set
                {
                    m_rule.m_backExtenOrTrimfInfoHolder = value;
                }
            }

            public override Bentley.RalmeNo.Objects.IObjectHolder AheadExtenOrTrimfInfoHolder
            {
                get
                {
                    return m_rule.m_aheadExtenOrTrimfInfoHolder;
                }
                set
                {
                    m_rule.m_aheadExtenOrTrimfInfoHolder = value;
                }
            }

            public override Bentley.RalmeNo.Objects.OptionEntry<TransitionExtendOrTrimElementOption> TruncateOption
            {
                get
                {
                    return m_rule.m_truncateOption;
                }
                set
                {
                    m_rule.m_truncateOption = value;
                }
            }

            private BackAndAheadElementsRule m_rule;

        }
        #endregion

        /// <summary>
        /// An enumeration for messages that we log in this rule.
        /// </summary>
        protected enum ErrorTag : int
        {
            /// <summary>
            /// This value is also the status id used by AddGeometricObjectStatus and
            /// RemoveObjectStatus.
            /// </summary>
            RangeRatioBeyondLimit = 1001
        }

        /// <summary>
        /// An enumeration for entries that we store.
        /// </summary>
        private enum EntryTag : int
        {
            /// <summary>
            /// These tag values identify the stored entries, so changing them would break lookups
            /// of entries that were stored under the old values.
            /// </summary>
            BackOffset = 1,
            AheadOffset = 2,
            BackComponentSnapPoint = 31,
            AheadComponentSnapPoint = 32,
        }

        /// <summary>
        /// An enumeration for targets that we store.
        /// </summary>
        private enum TargetTag : int
        {
            BackConstrainedPoint = 1,
            AheadConstrainedPoint = 2,
        }
    }
}
