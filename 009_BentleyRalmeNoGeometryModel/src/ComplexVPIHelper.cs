namespace Bentley.RalmeNo.GeometryModel
{

using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;
using VerticalCurveTypeSelection = Bentley.RalmeNo.GeometryModel.ProfileCurveBetweenElementsRule.VerticalCurveTypeSelection;
using CrestSagSelection = Bentley.RalmeNo.GeometryModel.ProfileCurveBetweenElementsRule.CrestSagSelection;
    
/// <summary>
/// Helper class for handling complex of VPIs
/// </summary>
public class ComplexVPIHelper
    {
    /// <summary>
    /// Rebuilt from the PI list by each constructor and by the persist methods. It stays null while
    /// there are fewer than two PIs.
    /// </summary>
    private ComplexProfileToProfilesRule m_ComplexProfileToProfilesRule;
    private readonly CivilModel m_model;
    private readonly BaseProfileEntityFactory m_complexEntityFactory;

    /// <summary>
    /// Unique Guid to specify whether a line between two VPIs of a complex of VPIs is a parametric point rule (PI based) or another type of rule
    /// </summary>
    public static readonly System.Guid TAG_PIBasedLineRule = new Guid("{FE51C7CC-ACB6-4e57-98D3-C8EAD3F75A43}");
    #region Constructor

    /// <summary>
    /// Ordered PI store. Position i holds the PI whose line runs from PI i-1 to PI i and whose
    /// curve, if any, sits at PI i.
    /// </summary>
    private System.Collections.IList m_piList = new ArrayList();
    /// <summary>
    /// Internal constructor method
    /// </summary>
    internal ComplexVPIHelper()
        {
        }

    /// <summary>
    /// Initializes ComplexVPIHelper instance
    /// </summary>
    /// <param name="objectspace">Object tracker</param>
    /// <param name="civilModel">Civil Model</param>
    /// <param name="piEntries">VPI point entry</param>
    /// <param name="slopeEntry">Slope between VPIs from the grade list</param>
    /// <param name="vcParamater">K value</param>
    /// <param name="length">Vertical curve length</param>
    /// <param name="backTransitionDefinitions">Back profile curve definition</param>
    /// <param name="aheadTransitionDefinitions">Ahead profile curve definition</param>
    /// <param name="verticalCurveType">Symmetric or aymmetric</param>
    /// <param name="pointEntityFactory">Factory to create the point based on input type</param>
    /// <param name="profileEntityFactory">Profile entity factory for lines</param>
    /// <param name="complexEntityFactory">profile entity factory for complex</param>
    /// <param name="constrainedPointFactory">Constrained point entity factory for transitions</param>
    /// <param name="collectedRules">Collected rules that needs to be added to object tracker</param>
    public ComplexVPIHelper
        (
        IObjectTracker objectspace,
        CivilModel civilModel,
        IEnumerable<PointEntryHolder> piEntries,
        SlopeEntry slopeEntry,
        VerticalCurveParameterEntry vcParamater,
        DistanceEntry length,
        TransitionDefinition backTransitionDefinitions,
        TransitionDefinition aheadTransitionDefinitions,
        OptionEntry<VerticalCurveTypeSelection> verticalCurveType,
        IPointEntity2dFactory pointEntityFactory,
        BaseProfileEntityFactory profileEntityFactory,
        BaseProfileEntityFactory complexEntityFactory,
        IConstrainedPointEntity2dFactory constrainedPointFactory,
        List<Object> collectedRules
        )
        {
        // Each constructor follows the same order: add all PIs first, then build every line, then
        // the curves. Curves need the lines of both neighbours to exist before they can be wired.
        m_model = civilModel;
        m_complexEntityFactory = complexEntityFactory;
        foreach (PointEntryHolder piEntry in piEntries)
            {
            this.AddPI(piEntry, slopeEntry, vcParamater, length);
            }
        this.SetLineRules(civilModel, pointEntityFactory, profileEntityFactory);
        // Index 0 is skipped. The last index returns inside SetTransitionRule because it has no
        // line after it.
        for (int i = 1; i < this.SortedPIsList.Count; i++)
            {
            this.SetTransitionRule(objectspace, civilModel, this.SortedPIsList[i] as VPIHelper, i, vcParamater, length, backTransitionDefinitions, aheadTransitionDefinitions, verticalCurveType, profileEntityFactory, constrainedPointFactory, collectedRules);
            }
        // Built last, so it can gather the lines and curves that were just created.
        this.ComplexProfileToProfilesRule = ConstructComplexProfileToProfilesRule(null, m_complexEntityFactory);
        }

    /// <summary>
    /// Initializes ComplexVPIHelper instance
    /// </summary>
    /// <param name="objectspace">Object Tracker</param>
    /// <param name="civilModel">Civil Model</param>
    /// <param name="piEntries">VPI point entry</param>
    /// <param name="slopeEntry">Slope between VPIs from the grade list</param>
    /// <param name="length">Vertical curve length</param>
    /// <param name="backTransitionDefinitions">Back profile curve definition</param>
    /// <param name="aheadTransitionDefinitions">Ahead profile curve definition</param>
    /// <param name="verticalCurveType">Symmetric or aymmetric</param>
    /// <param name="radius">Radius of the curve</param>
    /// <param name="pointEntityFactory">Factory to create the point based on input type</param>
    /// <param name="profileEntityFactory">Profile entity factory for lines</param>
    /// <param name="complexEntityFactory">profile entity factory for complex</param>
    /// <param name="constrainedPointFactory">Constrained point entity factory for transitions</param>
    /// <param name="collectedRules">Collected rules that needs to be added to object tracker</param>
    public ComplexVPIHelper
        (
        IObjectTracker objectspace,
        CivilModel civilModel,
        IEnumerable<PointEntryHolder> piEntries,
        SlopeEntry slopeEntry,
        DistanceEntry length,
        TransitionDefinition backTransitionDefinitions,
        TransitionDefinition aheadTransitionDefinitions,
        OptionEntry<VerticalCurveTypeSelection> verticalCurveType,
        RadiusEntry radius,
        IPointEntity2dFactory pointEntityFactory,
        BaseProfileEntityFactory profileEntityFactory,
        BaseProfileEntityFactory complexEntityFactory,
        IConstrainedPointEntity2dFactory constrainedPointFactory,
        List<Object> collectedRules
        )
        {
        m_model = civilModel;
        m_complexEntityFactory = complexEntityFactory;
        foreach (PointEntryHolder piEntry in piEntries)
            {
            this.AddPI(piEntry, slopeEntry, radius, length);
            }
        this.SetLineRules(civilModel, pointEntityFactory, profileEntityFactory);
        for (int i = 1; i < this.SortedPIsList.Count; i++)
            {
            this.SetTransitionRule(objectspace, civilModel, this.SortedPIsList[i] as VPIHelper, i, length, backTransitionDefinitions, aheadTransitionDefinitions, verticalCurveType, radius, profileEntityFactory, constrainedPointFactory, collectedRules);
            }
        this.ComplexProfileToProfilesRule = ConstructComplexProfileToProfilesRule(null, m_complexEntityFactory);
        }

    /// <summary>
    /// Initializes ComplexVPIHelper instance
    /// </summary>
    /// <param name="objectspace">Object Tracker</param>
    /// <param name="civilModel">Civil Model</param>
    /// <param name="piEntries">VPI point entry</param>
    /// <param name="slopeEntry">Slope between VPIs from the grade list</param>
    /// <param name="length1">Length rght half</param>
    /// <param name="length2">Length left half</param>
    /// <param name="backTransitionDefinitions">Back profile curve definition</param>
    /// <param name="aheadTransitionDefinitions">Ahead profile curve definition</param>
    /// <param name="verticalCurveType">Symmetric or aymmetric</param>
    /// <param name="pointEntityFactory">Factory to create the point based on input type</param>
    /// <param name="profileEntityFactory">Profile entity factory for lines</param>
    /// <param name="complexEntityFactory">profile entity factory for complex</param>
    /// <param name="constrainedPointFactory">Constrained point entity factory for transitions</param>
    /// <param name="collectedRules">Collected rules that needs to be added to object tracker</param>
    public ComplexVPIHelper
        (
        IObjectTracker objectspace,
        CivilModel civilModel,
        IEnumerable<PointEntryHolder> piEntries,
        SlopeEntry slopeEntry,
        DistanceEntry length1,
        DistanceEntry length2,
        TransitionDefinition backTransitionDefinitions,
        TransitionDefinition aheadTransitionDefinitions,
        OptionEntry<VerticalCurveTypeSelection> verticalCurveType,
        IPointEntity2dFactory pointEntityFactory,
        BaseProfileEntityFactory profileEntityFactory,
        BaseProfileEntityFactory complexEntityFactory,
        IConstrainedPointEntity2dFactory constrainedPointFactory,
        List<Object> collectedRules
        )
        {
        m_model = civilModel;
        m_complexEntityFactory = complexEntityFactory;
        foreach (PointEntryHolder piEntry in piEntries)
            {
            this.AddPI(piEntry, slopeEntry, length1, length2);
            }
        this.SetLineRules(civilModel, pointEntityFactory, profileEntityFactory);
        for (int i = 1; i < this.SortedPIsList.Count; i++)
            {
            this.SetTransitionRule(objectspace, civilModel, this.SortedPIsList[i] as VPIHelper, i, length1, length2, backTransitionDefinitions, aheadTransitionDefinitions, profileEntityFactory, constrainedPointFactory, collectedRules);
            }
        this.ComplexProfileToProfilesRule = ConstructComplexProfileToProfilesRule(null, m_complexEntityFactory);
        }

    #endregion

    #region public methods for adding a PI

    /// <summary>
    /// Adds a new PI and the corresponding line and transition rules
    /// </summary>
    /// <param name="objectspace">Object Tracker</param>
    /// <param name="civilModel">Civil Model</param>
    /// <param name="piEntry">PI entry</param>
    /// <param name="slopeEntry">Slope entry</param>
    /// <param name="vcParamater">K value</param>
    /// <param name="length">Length of the curve</param>
    /// <param name="backTransitionDefinition">Back profile curve definition</param>
    /// <param name="aheadTransitionDefinition">Ahead profile curve definition</param>
    /// <param name="verticalCurveType">Symmetric or Aymmetric</param>
    /// <param name="pointEntityFactory">Factory to create point based on input type</param>
    /// <param name="profileEntityFactory">Profile entity factory for line</param>
    /// <param name="constrainedPointFactory">constrained point entity factory for transition</param>
    /// <param name="collectedRules">Collected rules that needs to be added to object tracker</param>
    public void AddPI
        (
        IObjectTracker objectspace,
        CivilModel civilModel,
        PointEntryHolder piEntry,
        SlopeEntry slopeEntry,
        VerticalCurveParameterEntry vcParamater,
        DistanceEntry length,
        TransitionDefinition backTransitionDefinition,
        TransitionDefinition aheadTransitionDefinition,
        OptionEntry<VerticalCurveTypeSelection> verticalCurveType,
        IPointEntity2dFactory pointEntityFactory,
        BaseProfileEntityFactory profileEntityFactory,
        IConstrainedPointEntity2dFactory constrainedPointFactory,
        List<Object> collectedRules
        )
        {
        // The new PI is appended, so its line starts at the previous last PI. Its transition call
        // returns at once because it is now last.
        this.AddPI(piEntry, slopeEntry, vcParamater, length);
        this.SetLineRule(civilModel, this.SortedPIsList[this.PICount - 1] as VPIHelper, this.PICount - 1, pointEntityFactory, profileEntityFactory);
        this.SetTransitionRule(objectspace, civilModel, this.SortedPIsList[this.PICount - 1] as VPIHelper, this.PICount - 1, vcParamater, length, backTransitionDefinition, aheadTransitionDefinition, verticalCurveType, profileEntityFactory, constrainedPointFactory, collectedRules);
        // The previous last PI now has a following line and needs its rules refreshed. The new
        // PI's own line is then refreshed as well.
        if (this.PICount > 1)
            {
            this.UpdateRules(this.PICount - 2);
            }
        this.UpdateRules(this.PICount - 1);
        }
    /// <summary>
    /// Adds a new PI and the corresponding line and transition rules
    /// </summary>
    /// <param name="objectspace">Object Tracker</param>
    /// <param name="civilModel">Civil Model</param>
    /// <param name="piEntry">PI entry</param>
    /// <param name="slopeEntry">Slope entry</param>
    /// <param name="length">Length of the curve</param>
    /// <param name="backTransitionDefinition">Back profile curve definition</param>
    /// <param name="aheadTransitionDefinition">Ahead profile curve definition</param>
    /// <param name="verticalCurveType">Symmetric or Aymmetric</param>
    /// <param name="radius">Radius of the curve</param>
    /// <param name="pointEntityFactory">Factory to create point based on input type</param>
    /// <param name="profileEntityFactory">Profile entity factory for line</param>
    /// <param name="constrainedPointFactory">constrained point entity factory for transition</param>
    /// <param name="collectedRules">Collected rules that needs to be added to object tracker</param>
    public void AddPI
        (
        IObjectTracker objectspace,
        CivilModel civilModel,
        PointEntryHolder piEntry,
        SlopeEntry slopeEntry,
        DistanceEntry length,
        TransitionDefinition backTransitionDefinition,
        TransitionDefinition aheadTransitionDefinition,
        OptionEntry<VerticalCurveTypeSelection> verticalCurveType,
        RadiusEntry radius,
        IPointEntity2dFactory pointEntityFactory,
        BaseProfileEntityFactory profileEntityFactory,
        IConstrainedPointEntity2dFactory constrainedPointFactory,
        List<Object> collectedRules
        )
        {
        AddPI(piEntry, slopeEntry, radius, length);
        SetLineRule(civilModel, this.SortedPIsList[this.PICount - 1] as VPIHelper, this.PICount - 1, pointEntityFactory, profileEntityFactory);
        SetTransitionRule(objectspace, civilModel, this.SortedPIsList[this.PICount - 1] as VPIHelper, this.PICount - 1, length, backTransitionDefinition, aheadTransitionDefinition, verticalCurveType, radius, profileEntityFactory, constrainedPointFactory, collectedRules);
        if (this.PICount > 1)
            {
            this.UpdateRules(this.PICount - 2);
            }
        this.UpdateRules(this.PICount - 1);
        }

    /// <summary>
    /// Adds a new PI and the corresponding line and transition rules
    /// </summary>
    /// <param name="objectspace">Object Tracker</param>
    /// <param name="civilModel">Civil Model</param>
    /// <param name="piEntry">PI entry</param>
    /// <param name="slopeEntry">Slope entry</param>
    /// <param name="length1">Length of the right half curve</param>
    /// <param name="length2">Length of the left half</param>
    /// <param name="backTransitionDefinition">Back profile curve definition</param>
    /// <param name="aheadTransitionDefinition">Ahead profile curve definition</param>
    /// <param name="verticalCurveType">Symmetric or Aymmetric</param>
    /// <param name="pointEntityFactory">Factory to create point based on input type</param>
    /// <param name="profileEntityFactory">Profile entity factory for line</param>
    /// <param name="constrainedPointFactory">constrained point entity factory for transition</param>
    /// <param name="collectedRules">Collected rules that needs to be added to object tracker</param>
    public void AddPI
        (
        IObjectTracker objectspace,
        CivilModel civilModel,
        PointEntryHolder piEntry,
        SlopeEntry slopeEntry,
        DistanceEntry length1,
        DistanceEntry length2,
        TransitionDefinition backTransitionDefinition,
        TransitionDefinition aheadTransitionDefinition,
        OptionEntry<VerticalCurveTypeSelection> verticalCurveType,
        IPointEntity2dFactory pointEntityFactory,
        BaseProfileEntityFactory profileEntityFactory,
        IConstrainedPointEntity2dFactory constrainedPointFactory,
        List<Object> collectedRules
        )
        {
        AddPI(piEntry, slopeEntry, length1, length2);
        SetLineRule(civilModel, this.SortedPIsList[this.PICount - 1] as VPIHelper, this.PICount - 1, pointEntityFactory, profileEntityFactory);
        SetTransitionRule(objectspace, civilModel, this.SortedPIsList[this.PICount - 1] as VPIHelper, this.PICount - 1, length1, length2, backTransitionDefinition, aheadTransitionDefinition, profileEntityFactory, constrainedPointFactory, collectedRules);
        if (this.PICount > 1)
            {
            this.UpdateRules(this.PICount - 2);
            }
        this.UpdateRules(this.PICount - 1);
        }

    /// <summary>
    /// Adds a new PI to this object
    /// </summary>
    /// <param name="pointEntry">PI entry</param>
    /// <param name="slopeEntry">Slope entry</param>
    /// <param name="vcParamater">K Value</param>
    /// <param name="length">Length of the curve</param>
    public void AddPI
        (
        PointEntryHolder pointEntry,
        SlopeEntry slopeEntry,
        VerticalCurveParameterEntry vcParamater,
        DistanceEntry length
        )
        {
        VPIHelper pi = new VPIHelper(pointEntry.Entry);
        pi.VerticalCurveParameterEntry = vcParamater;
        pi.SlopeEntry = slopeEntry;
        pi.LengthEntry = length;
        this.SortedPIsList.Add(pi);
        }

    /// <summary>
    /// Adds a new PI to this object
    /// </summary>
    /// <param name="pointEntry">PI entry</param>
    /// <param name="slopeEntry">Slope entry</param>
    /// <param name="radius">Radius at the PI</param>
    /// <param name="length">Length of the curve</param>
    public void AddPI
        (
        PointEntryHolder pointEntry,
        SlopeEntry slopeEntry,
        RadiusEntry radius,
        DistanceEntry length
        )
        {
        VPIHelper pi = new VPIHelper(pointEntry.Entry);
        pi.Radius = radius;
        pi.SlopeEntry = slopeEntry;
        pi.LengthEntry = length;
        this.SortedPIsList.Add(pi);
        }

    /// <summary>
    /// Adds a new PI to this object
    /// </summary>
    /// <param name="pointEntry">PI entry</param>
    /// <param name="slopeEntry">Slope entry</param>
    /// <param name="length1">Right curve length</param>
    /// <param name="length2">Left curve length</param> 
    public void AddPI
        (
        PointEntryHolder pointEntry,
        SlopeEntry slopeEntry,
        DistanceEntry length1,
        DistanceEntry length2
        )
        {
        VPIHelper pi = new VPIHelper(pointEntry.Entry);
        pi.SlopeEntry = slopeEntry;
        pi.Length1Entry = length1;
        pi.Length2Entry = length2;
        this.SortedPIsList.Add(pi);
        }
    #endregion

    #region public methods for manipulating PIs

    /// <summary>
    /// Updates the transition rule of the last PI
    /// </summary>
    /// <param name="objectspace">Object Tracker</param>
    /// <param name="vcParamater">K value</param>
    /// <param name="length">Curve length</param>
    /// <param name="backTransitionDefinition">Back profile curve definition</param>
    /// <param name="aheadTransitionDefinition">Ahead profile curve definition</param>
    /// <param name="verticalCurveType">Symmetric or Aymmetric</param>
    /// <param name="profileEntityFactory">Profile entity factory for line</param>
    /// <param name="constrainedPointFactory">constrained point entity factory for transition</param>
    /// <param name="collectedRules">Collected rules that needs to be added to object tracker</param>
    public void UpdatelastVPITransition(IObjectTracker objectspace, VerticalCurveParameterEntry vcParamater, DistanceEntry length, TransitionDefinition backTransitionDefinition, TransitionDefinition aheadTransitionDefinition, OptionEntry<VerticalCurveTypeSelection> verticalCurveType, BaseProfileEntityFactory profileEntityFactory, IConstrainedPointEntity2dFactory constrainedPointFactory, List<Object> collectedRules)
        {
        // After an append, the last PI cannot carry a curve, so the curve that becomes possible
        // belongs to the second-to-last PI. At least three PIs are needed.
        if (this.PICount > 2)
            {
            this.SetTransitionRule(objectspace, this.m_model, this.SortedPIsList[this.PICount - 2] as VPIHelper, this.PICount - 2, vcParamater, length, backTransitionDefinition, aheadTransitionDefinition, verticalCurveType, profileEntityFactory, constrainedPointFactory, collectedRules);
            }
        }
    /// <summary>
    /// Update the transition rule of the last PI
    /// </summary>
    /// <param name="objectspace">Object Tracker</param>
    /// <param name="length">Curve length</param>
    /// <param name="backTransitionDefinition">Back profile curve definition</param>
    /// <param name="aheadTransitionDefinition">Ahead profile curve definition</param>
    /// <param name="verticalCurveType">Symmetric or Aymmetric</param>
    /// <param name="radius">Radius at the PI</param>
    /// <param name="profileEntityFactory">Profile entity factory for line</param>
    /// <param name="constrainedPointFactory">constrained point entity factory for transition</param>
    /// <param name="collectedRules">Collected rules that needs to be added to object tracker</param>
    public void UpdatelastVPITransition(IObjectTracker objectspace, DistanceEntry length, TransitionDefinition backTransitionDefinition, TransitionDefinition aheadTransitionDefinition, OptionEntry<VerticalCurveTypeSelection> verticalCurveType, RadiusEntry radius, BaseProfileEntityFactory profileEntityFactory, IConstrainedPointEntity2dFactory constrainedPointFactory, List<Object> collectedRules)
        {
        if (this.PICount > 2)
            {
            this.SetTransitionRule(objectspace, this.m_model, this.SortedPIsList[this.PICount - 2] as VPIHelper, this.PICount - 2, length, backTransitionDefinition, aheadTransitionDefinition, verticalCurveType, radius, profileEntityFactory, constrainedPointFactory, collectedRules);
            }
        }

    /// <summary>
    /// Updates the transition rule of the last PI
    /// </summary>
    /// <param name="objectspace">Object Tracker</param>
    /// <param name="length1">Curve right length</param>
    /// <param name="length2">Curve left length</param>
    /// <param name="backTransitionDefinition">Back profile curve definition</param>
    /// <param name="aheadTransitionDefinition">Ahead profile curve definition</param>
    /// <param name="verticalCurveType">Symmetric or Aymmetric</param>
    /// <param name="profileEntityFactory">Profile entity factory for line</param>
    /// <param name="constrainedPointFactory">constrained point entity factory for transition</param>
    /// <param name="collectedRules">Collected rules that needs to be added to object tracker</param>
    public void UpdatelastVPITransition(IObjectTracker objectspace, DistanceEntry length1, DistanceEntry length2, TransitionDefinition backTransitionDefinition, TransitionDefinition aheadTransitionDefinition, OptionEntry<VerticalCurveTypeSelection> verticalCurveType, BaseProfileEntityFactory profileEntityFactory, IConstrainedPointEntity2dFactory constrainedPointFactory, List<Object> collectedRules)
        {
        if (this.PICount > 2)
            {
            this.SetTransitionRule(objectspace, this.m_model, this.SortedPIsList[this.PICount - 2] as VPIHelper, this.PICount - 2, length1, length2, backTransitionDefinition, aheadTransitionDefinition, profileEntityFactory, constrainedPointFactory, collectedRules);
            }
        }
    /// <summary>
    /// Replaces an existing PI
    /// </summary>
    /// <param name="objectspace">Object Tracker</param>
    /// <param name="index">Index of the PI that needs to be replaces</param>
    /// <param name="newPiEntry">New PI</param>
    /// <param name="vcParamater">K value</param>
    /// <param name="slopeEntry">Slope entry</param>
    /// <param name="length">Length of the curve</param>
    /// <param name="backTransitionDefinition">Back profile curve definition</param>
    /// <param name="aheadTransitionDefinition">Ahead profile curve definition</param>
    /// <param name="verticalCurveType">Symmetric or Aymmetric</param>
    /// <param name="pointEntityFactory">Factory to create point based on input type</param>
    /// <param name="profileEntityFactory">Profile entity factory for line</param>
    /// <param name="constrainedPointFactory">constrained point entity factory for transition</param>
    /// <param name="collectedRules">Collected rules that needs to be added to object tracker</param>        
    public void ReplacePI(IObjectTracker objectspace, int index, PointEntryHolder newPiEntry, VerticalCurveParameterEntry vcParamater, SlopeEntry slopeEntry, DistanceEntry length, TransitionDefinition backTransitionDefinition, TransitionDefinition aheadTransitionDefinition, OptionEntry<VerticalCurveTypeSelection> verticalCurveType, IPointEntity2dFactory pointEntityFactory, BaseProfileEntityFactory profileEntityFactory, IConstrainedPointEntity2dFactory constrainedPointFactory, List<Object> collectedRules)
        {
        // The index must be in range; this overload does not check it. The PI object is kept and
        // only its point and entries change, so rules that point at it stay valid.
        VPIHelper curPI = this.SortedPIsList[index] as VPIHelper;

        curPI.PointEntry.SetNewPointElement(newPiEntry.PointElement);

        curPI.LengthEntry = length;
        curPI.SlopeEntry = slopeEntry;
        curPI.VerticalCurveParameterEntry = vcParamater;

        // The previous PI's rules are refreshed because its curve's ahead line depends on this PI.
        if (index > 0)
            {
            this.UpdateRules(index - 1);
            }

        // This PI's own line ends at the moved point, so it is rebuilt.
        this.UpdateLineToPntRule(index);
        // The next PI's line starts at the moved point, so it is rebuilt too.
        if (index < this.PICount - 1)
            {
            this.UpdateRules(index + 1);
            }

        // A curve is set only for interior PIs, matching the range
        // UpdateTransitionRule handles.
        if (index > 0 && index < this.PICount - 1)
            {
            this.SetTransitionRule(objectspace, this.m_model, curPI, index, vcParamater, length, backTransitionDefinition, aheadTransitionDefinition, verticalCurveType, profileEntityFactory, constrainedPointFactory, collectedRules);
            }
        }

    /// <summary>
    /// Replaces an existing PI
    /// </summary>
    /// <param name="objectspace">Object Tracker</param>
    /// <param name="index">Index of the PI that needs to be replaces</param>
    /// <param name="newPiEntry">New PI</param>
    /// <param name="slopeEntry">Slope entry</param>
    /// <param name="length">Length of the curve</param>
    /// <param name="backTransitionDefinition">Back profile curve definition</param>
    /// <param name="aheadTransitionDefinition">Ahead profile curve definition</param>
    /// <param name="verticalCurveType">Symmetric or Aymmetric</param>
    /// <param name="radius">Radius at the PI</param>
    /// <param name="pointEntityFactory">Factory to create point based on input type</param>
    /// <param name="profileEntityFactory">Profile entity factory for line</param>
    /// <param name="constrainedPointFactory">constrained point entity factory for transition</param>
    /// <param name="collectedRules">Collected rules that needs to be added to object tracker</param>        
    public void ReplacePI(IObjectTracker objectspace, int index, PointEntryHolder newPiEntry, SlopeEntry slopeEntry, DistanceEntry length, TransitionDefinition backTransitionDefinition, TransitionDefinition aheadTransitionDefinition, OptionEntry<VerticalCurveTypeSelection> verticalCurveType, RadiusEntry radius, IPointEntity2dFactory pointEntityFactory, BaseProfileEntityFactory profileEntityFactory, IConstrainedPointEntity2dFactory constrainedPointFactory, List<Object> collectedRules)
        {
        VPIHelper curPI = this.SortedPIsList[index] as VPIHelper;

        curPI.PointEntry.SetNewPointElement(newPiEntry.PointElement);

        curPI.LengthEntry = length;
        curPI.SlopeEntry = slopeEntry;
        curPI.Radius = radius;

        if (index > 0)
            {
            this.UpdateRules(index - 1);
            }
        this.UpdateLineToPntRule(index);
        if (index < this.PICount - 1)
            {
            this.UpdateRules(index + 1);
            }
        if (index > 0 && index < this.PICount - 1)
            {
            this.SetTransitionRule(objectspace, this.m_model, curPI, index, length, backTransitionDefinition, aheadTransitionDefinition, verticalCurveType, radius, profileEntityFactory, constrainedPointFactory, collectedRules);
            }
        }

    /// <summary>
    /// Replaces an existing PI
    /// </summary>
    /// <param name="objectspace">Object Tracker</param>
    /// <param name="index">Index of the PI that needs to be replaces</param>
    /// <param name="newPiEntry">New PI</param>
    /// <param name="slopeEntry">Slope entry</param>
    /// <param name="length1">Curve right length</param>
    /// <param name="length2">Curve left length</param>
    /// <param name="backTransitionDefinition">Back profile curve definition</param>
    /// <param name="aheadTransitionDefinition">Ahead profile curve definition</param>
    /// <param name="verticalCurveType">Symmetric or Aymmetric</param>
    /// <param name="pointEntityFactory">Factory to create point based on input type</param>
    /// <param name="profileEntityFactory">Profile entity factory for line</param>
    /// <param name="constrainedPointFactory">constrained point entity factory for transition</param>
    /// <param name="collectedRules">Collected rules that needs to be added to object tracker</param>        
    public void ReplacePI(IObjectTracker objectspace, int index, PointEntryHolder newPiEntry, DistanceEntry length1, SlopeEntry slopeEntry, DistanceEntry length2, TransitionDefinition backTransitionDefinition, TransitionDefinition aheadTransitionDefinition, OptionEntry<VerticalCurveTypeSelection> verticalCurveType, IPointEntity2dFactory pointEntityFactory, BaseProfileEntityFactory profileEntityFactory, IConstrainedPointEntity2dFactory constrainedPointFactory, List<Object> collectedRules)
        {
        VPIHelper curPI = this.SortedPIsList[index] as VPIHelper;

        curPI.PointEntry.SetNewPointElement(newPiEntry.PointElement);
        curPI.Length1Entry = length1;
        curPI.SlopeEntry = slopeEntry;
        curPI.Length2Entry = length2;

        if (index > 0)
            {
            this.UpdateRules(index - 1);
            }
        this.UpdateLineToPntRule(index);
        if (index < this.PICount - 1)
            {
            this.UpdateRules(index + 1);
            }
        if (index > 0 && index < this.PICount - 1)
            {
            this.SetTransitionRule(objectspace, this.m_model, curPI, index, length1, length2, backTransitionDefinition, aheadTransitionDefinition, profileEntityFactory, constrainedPointFactory, collectedRules);
            }
        }

    /// <summary>
    /// Replaces a PI with the new one
    /// </summary>
    /// <param name="index">Index of the PI that needs to be replaces</param>
    /// <param name="newPiEntry">New PI</param>
    public void ReplacePI(int index, PointEntryHolder newPiEntry)
        {
        // Out-of-range indexes are ignored. Only the point moves; the slope and curve entries are
        // kept.
        if (index >= 0 && index < this.PICount)
            {
            VPIHelper curPI = this.SortedPIsList[index] as VPIHelper;
            curPI.PointEntry.SetNewPointElement(newPiEntry.PointElement);

            if (index > 0)
                {
                //update the first line
                this.UpdateRules(index - 1);
                }
            //update the rule of the current PI
            this.UpdateRules(index);
            // The next PI's line starts at this point, so it must be rebuilt too.
            if (index < this.PICount - 1)
                {
                //update the second line belonging with the selected PI
                this.UpdateRules(index + 1);
                }
            }
        }

    /// <summary>
    /// Removes a PI and modifies the rules to take that into account
    /// </summary>
    /// <param name="index">Index of PI which needs to be removed</param>
    public void RemovePI(int index)
        {
        // After removal, the PI that followed now sits at the given index, so its line must be
        // restarted from its new predecessor.
        this.SortedPIsList.RemoveAt(index);
        if (index < this.PICount)
            {
            this.UpdateRules(index);
            }

        // The previous PI is refreshed, as its curve used the removed PI's line as its ahead
        // element.
        if (index > 0)
            {
            this.UpdateRules(index - 1);
            }
        // Here PICount is already the reduced count.
        if (index < this.PICount - 1)
            {
            this.UpdateRules(index + 1);
            }
        }
    #endregion

    #region persist methods

    /// <summary>
    /// Gets or sets the complex rule built from the lines and transitions of the VPIs
    /// </summary>
    public ComplexProfileToProfilesRule ComplexProfileToProfilesRule
        {
        get { return m_ComplexProfileToProfilesRule; }
        set { m_ComplexProfileToProfilesRule = value; }
        }

    /// <summary>
    /// Removes a PI from this and its rules and persist
    /// </summary>
    public void RemovelastVPI()
        {
        // The list must not be empty. The rules of the new last PI are refreshed before its curve
        // is dropped.
        this.SortedPIsList.RemoveAt(this.SortedPIsList.Count - 1);
        if (this.PICount > 1)
            {
            this.UpdateRules(this.PICount - 1);
            }

        // The new last PI has no line after it, so any curve on it can no longer be valid and is
        // dropped before the complex is rebuilt. At least one PI must remain.
        VPIHelper lastPI = this.SortedPIsList[this.PICount - 1] as VPIHelper;
        if (lastPI.TransitionRule != null)
            {
            lastPI.TransitionRule = null;
            }
        this.ComplexProfileToProfilesRule = ConstructComplexProfileToProfilesRule(this.ComplexProfileToProfilesRule, m_complexEntityFactory);
        }

    /// <summary>
    /// Dropping the transition rule and persists the complex.
    /// </summary>
    public void PersistComplex()
        {
        // The last PI never keeps a curve in the saved complex. The list must not be empty.
        VPIHelper lastPI = this.SortedPIsList[this.PICount - 1] as VPIHelper;
        if (lastPI.TransitionRule != null)
            {
            lastPI.TransitionRule = null;
            }
        this.ComplexProfileToProfilesRule = ConstructComplexProfileToProfilesRule(this.ComplexProfileToProfilesRule, m_complexEntityFactory);
        }

    /// <summary>
    /// Persists all the line and transition rules associated with the VPIs in the specified object space
    /// </summary>
    /// <param name="objectSpace">Object Tracker</param>
    public void PersistRules(IObjectTracker objectSpace)
        {
        // Each PI owns at most one line rule and one transition rule.
        foreach (VPIHelper line in this.SortedPIsList)
            {
            if (line.ProfileLineSegmentRule != null)
                {
                objectSpace.PersistChanges(line.ProfileLineSegmentRule);
                }

            if (line.TransitionRule != null)
                {
                ProfileCurveBetweenElementsRule transition = line.TransitionRule;
                // The extend/trim rules are saved before the transition that creates them, so they
                // exist when the transition is saved.
                objectSpace.PersistChanges(transition.SetBackElementExtendOrTrimRule(true));
                objectSpace.PersistChanges(transition.SetAheadElementExtendOrTrimRule(true));
                objectSpace.PersistChanges(line.TransitionRule);
                }
            }
        }

    #endregion
    #region Helper Methods

    /// <summary>
    /// Sets an instance of ProfileLineSegmentRule for every PI after the first one.
    /// </summary>
    /// <param name="civilModel">Civil model</param>
    /// <param name="pointEntityFactory">Factory to create point based on input type</param>
    /// <param name="profileEntityFactory">Profile entity factory for line</param> 
    internal void SetLineRules(CivilModel civilModel, IPointEntity2dFactory pointEntityFactory, BaseProfileEntityFactory profileEntityFactory)
        {
        for (int i = 1; i < this.SortedPIsList.Count; i++)
            {
            VPIHelper line = this.SortedPIsList[i] as VPIHelper;
            SetLineRule(civilModel, line, i, pointEntityFactory, profileEntityFactory);
            }
        }

    /// <summary>
    /// Set the line rule for a specified PI
    /// </summary>
    /// <param name="civilModel">Civil model</param>
    /// <param name="pi">PI for which line rule needs to be added</param>
    /// <param name="index">Index of the PI</param>
    /// <param name="pointEntityFactory">Factory to create point based on input type</param>
    /// <param name="profileEntityFactory">Profile entity factory for line</param>
    internal void SetLineRule(CivilModel civilModel, VPIHelper pi, int index, IPointEntity2dFactory pointEntityFactory, BaseProfileEntityFactory profileEntityFactory)
        {
        // The line for PI i spans from PI i-1 to PI i. For PI 0 both ends are the same point,
        // which gives a zero-length line.
        PointEntry backPositionPoint = pi.PointEntry.ShallowCopy() as PointEntry;
        PointEntry aheadPositionPoint = pi.PointEntry.ShallowCopy() as PointEntry;
        if (index > 0)
            {
            backPositionPoint = (this.SortedPIsList[index - 1] as VPIHelper).PointEntry.ShallowCopy() as PointEntry;
            }
        if (pi.SlopeEntry != null)
            {
            // The segment length is the station difference between the two PIs. For example, a
            // back PI at X=100 and this PI at X=250 give 150.
            DistanceEntry length = new DistanceEntry(aheadPositionPoint.PointElement.Coordinates.X - backPositionPoint.PointElement.Coordinates.X);
            SegmentDefinition newSegDef = new SegmentDefinition(backPositionPoint, length);
            // With a slope the line is fixed by origin and grade, so the PI's elevation does not
            // define it. Without a slope the line passes through both PIs.
            pi.ProfileLineSegmentRule = new ProfileLineSegmentRule(civilModel, new ProfileLineByOriginGradeRule(civilModel, backPositionPoint, pi.SlopeEntry), newSegDef, profileEntityFactory);
            }
        else
            {
            pi.ProfileLineSegmentRule = new ProfileLineSegmentRule(civilModel, new ProfileLineByOriginThroughPointRule(civilModel, backPositionPoint, aheadPositionPoint), new SegmentDefinition(backPositionPoint, aheadPositionPoint), profileEntityFactory);
            }
        // The tag marks the line as PI-based so it can be told apart from other line rules.
        pi.ProfileLineSegmentRule.SetTag(TAG_PIBasedLineRule);
        // Only the lines of PIs 1 to n-1 form the final geometry.
        if (index == 0)
            {
            // For the first pi in a complex the line to pi rule is just for construction 
            //  only the 2nd to last linetopi rule will be part of final geometry of a complex so set it as construction
            pi.ProfileLineSegmentRule.TargetProfileEntity.GeometryClass = Bentley.RalmeNo.GeometryModel.GeometryClass.Construction;
            }
        }

    /// <summary>
    /// Sets the profile curve between element rule for specified ProfileLine rules.
    /// </summary>
    /// <param name="objectspace">Object tracker</param>
    /// <param name="civilModel">Civil model</param>
    /// <param name="pi">VPI helper instance</param>
    /// <param name="index">Index of the VPI</param>
    /// <param name="vcParamater">K value</param>    
    /// <param name="length">Curve length</param>
    /// <param name="backTransitionDefinition">Back profile curve definition</param>
    /// <param name="aheadTransitionDefinition">Ahead profile curve definition</param>
    /// <param name="verticalCurveType">Symmetric or Aymmetric</param>    
    /// <param name="profileEntityFactory">Profile entity factory for line</param>
    /// <param name="constrainedPointFactory">constrained point entity factory for transition</param>
    /// <param name="intervalDefinitionRules">Collects the rules that need to be added to the object tracker</param>
    internal void SetTransitionRule(IObjectTracker objectspace, CivilModel civilModel, VPIHelper pi, int index, VerticalCurveParameterEntry vcParamater, DistanceEntry length, TransitionDefinition backTransitionDefinition, TransitionDefinition aheadTransitionDefinition, OptionEntry<VerticalCurveTypeSelection> verticalCurveType, BaseProfileEntityFactory profileEntityFactory, IConstrainedPointEntity2dFactory constrainedPointFactory, List<Object> intervalDefinitionRules)
        {
        // A curve needs a grade line arriving at the PI and another leaving it, so the first and
        // last PIs never get a transition. This also makes a newly appended PI return here
        // untouched until a later PI is added after it.
        if (index == 0 || index == this.SortedPIsList.Count - 1)
            {
            return;
            }

        DPoint3d vpiPoint = pi.PointEntry.PointElement.Coordinates;
        // The back element is this PI's own line, which runs from the previous PI to this one.
        ProfileEntity backProfile = pi.ProfileLineSegmentRule.TargetProfileEntity;
        ProfileEntity aheadProfile = pi.ProfileLineSegmentRule.TargetProfileEntity;

        VPIHelper backPI = this.SortedPIsList[index - 1] as VPIHelper;
        VPIHelper aheadPI = this.SortedPIsList[index + 1] as VPIHelper;
        // The ahead element is the next PI's line, which starts at this PI.
        aheadProfile = aheadPI.ProfileLineSegmentRule.TargetProfileEntity;
        Bentley.RalmeNo.LinearGeometry.LinearElement line = new ProfileLine(backPI.PointEntry.PointElement.Coordinates, aheadPI.PointEntry.PointElement.Coordinates);
        double offset = line.ProjectPointOnPerpendicular(vpiPoint).Offset;
        OptionEntry<CrestSagSelection> direction = new OptionEntry<CrestSagSelection>(CrestSagSelection.PIBase);
        // When the next PI lies at a smaller X than the previous one, the chain runs backwards
        // along the profile, so the crest/sag choice is mirrored.
        if (aheadPI.PointEntry.Value.X < backPI.PointEntry.Value.X)
            {
            direction.Value = CrestSagSelection.ReversePIBase;
            }
        vpiPoint = line.GetPointAtDistanceOffset(line.Length / 2.0, 0.0).Coordinates;

        // First build: a K value takes priority over a length. A zero or missing value means no
        // curve at this PI, and no rule is created.
        if (pi.TransitionRule == null)
            {
            if (vcParamater != null)
                {
                if (vcParamater.Value == 0)
                    {
                    return;
                    }
                pi.TransitionRule = new ProfileCurveBetweenElementsRule(civilModel, backProfile, new DeltaZEntry(0), aheadProfile, new DeltaZEntry(0), null, null, vcParamater, direction, verticalCurveType, new OptionEntry<TransitionExtendOrTrimElementOption>(TransitionExtendOrTrimElementOption.None), profileEntityFactory, constrainedPointFactory);
                }
            else if (length != null)
                {
                if (length.Value == 0)
                    {
                    return;
                    }
                pi.TransitionRule = new ProfileCurveBetweenElementsRule(civilModel, backProfile, new DeltaZEntry(0), aheadProfile, new DeltaZEntry(0), null, null, length, direction, verticalCurveType, new OptionEntry<TransitionExtendOrTrimElementOption>(TransitionExtendOrTrimElementOption.None), profileEntityFactory, constrainedPointFactory);
                }
            else
                {
                return; //No transition radius/lenght/vcParameter
                }

            // The shared list may already hold rules from earlier PIs. The rule is dropped only
            // when the list is still empty after both calls, meaning no PI has produced an
            // extend/trim rule yet.
            if (intervalDefinitionRules != null)
                {
                IntervalDefinitionRule ahead = pi.TransitionRule.SetAheadElementExtendOrTrimRule(true);
                if (ahead != null)
                    {
                    intervalDefinitionRules.Add(ahead);
                    }

                IntervalDefinitionRule back = pi.TransitionRule.SetBackElementExtendOrTrimRule(true);
                if (back != null)
                    {
                    intervalDefinitionRules.Add(back);
                    }
                if (intervalDefinitionRules.Count == 0)
                    {
                    pi.TransitionRule = null;
                    return;
                    }
                }
            }
        else
            {
            // An existing rule whose K value or length has become zero, or which now has neither,
            // is removed. Its curve entity is also marked for deletion so no orphan remains in the
            // object space.
            if ((vcParamater != null && vcParamater.Value == 0) || (length != null && length.Value == 0) || (vcParamater == null && length == null))
                {
                //delete
                if (pi.TransitionRule.TargetProfileEntity != null)
                    {
                    objectspace.MarkForDeletion(pi.TransitionRule.TargetProfileEntity);
                    objectspace.PersistChanges(pi.TransitionRule.TargetProfileEntity);
                    }
                pi.TransitionRule = null;
                return;
                }
            // The neighbours may have moved, so the direction and both elements are refreshed on
            // every update, not only the size.
            pi.TransitionRule.CrestSagSelectionOption = direction;
            pi.TransitionRule.VerticalCurveTypeSelectionOption.Value = verticalCurveType.Value;
            if (vcParamater != null)
                {
                pi.TransitionRule.SetVCParameter(vcParamater);
                }
            if (length != null)
                {
                pi.TransitionRule.SetLength(length);
                }
            pi.TransitionRule.SetBackElement(backProfile);
            pi.TransitionRule.SetAheadElement(aheadProfile);
            if (aheadTransitionDefinition != null)
                {
                pi.TransitionRule.SetAheadTransitionDefinition(aheadTransitionDefinition);
                }
            if (backTransitionDefinition != null)
                {
                pi.TransitionRule.SetBackTransitionDefinition(backTransitionDefinition);
                }

            if (intervalDefinitionRules != null)
                {
                IntervalDefinitionRule ahead = pi.TransitionRule.SetAheadElementExtendOrTrimRule(true);
                if (ahead != null)
                    {
                    intervalDefinitionRules.Add(ahead);
                    }

                IntervalDefinitionRule back = pi.TransitionRule.SetBackElementExtendOrTrimRule(true);
                if (back != null)
                    {
                    intervalDefinitionRules.Add(back);
                    }
                // Same empty-list rule as on first build, except that an existing curve entity
                // must also be deleted from the object space.
                if (intervalDefinitionRules.Count == 0)
                    {
                    if (pi.TransitionRule.TargetProfileEntity != null)
                        {
                        objectspace.MarkForDeletion(pi.TransitionRule.TargetProfileEntity);
                        objectspace.PersistChanges(pi.TransitionRule.TargetProfileEntity);
                        }
                    pi.TransitionRule = null;
                    }
                }
            }
        }

    /// <summary>
    /// Sets the profile curve between element rule for specified ProfileLine rules.
    /// </summary>
    /// <param name="objectspace">Object tracker</param>
    /// <param name="civilModel">Civil model</param>
    /// <param name="pi">VPI helper instance</param>
    /// <param name="index">Index of the VPI</param>
    /// <param name="length">Curve length</param>
    /// <param name="backTransitionDefinition">Back profile curve definition</param>
    /// <param name="aheadTransitionDefinition">Ahead profile curve definition</param>
    /// <param name="verticalCurveType">Symmetric or Aymmetric</param>
    /// <param name="radius">Radius at the PI</param>
    /// <param name="profileEntityFactory">Profile entity factory for line</param>
    /// <param name="constrainedPointFactory">constrained point entity factory for transition</param>
    /// <param name="intervalDefinitionRules">Collects the rules that need to be added to the object tracker</param>
    internal void SetTransitionRule(IObjectTracker objectspace, CivilModel civilModel, VPIHelper pi, int index, DistanceEntry length, TransitionDefinition backTransitionDefinition, TransitionDefinition aheadTransitionDefinition, OptionEntry<VerticalCurveTypeSelection> verticalCurveType, RadiusEntry radius, BaseProfileEntityFactory profileEntityFactory, IConstrainedPointEntity2dFactory constrainedPointFactory, List<Object> intervalDefinitionRules)
        {
        if (index == 0 || index == this.SortedPIsList.Count - 1)
            {
            return;
            }

        DPoint3d vpiPoint = pi.PointEntry.PointElement.Coordinates;
        ProfileEntity backProfile = pi.ProfileLineSegmentRule.TargetProfileEntity;
        ProfileEntity aheadProfile = pi.ProfileLineSegmentRule.TargetProfileEntity;

        VPIHelper backPI = this.SortedPIsList[index - 1] as VPIHelper;
        VPIHelper aheadPI = this.SortedPIsList[index + 1] as VPIHelper;
        aheadProfile = aheadPI.ProfileLineSegmentRule.TargetProfileEntity;
        Bentley.RalmeNo.LinearGeometry.LinearElement line = new ProfileLine(backPI.PointEntry.PointElement.Coordinates, aheadPI.PointEntry.PointElement.Coordinates);
        double offset = line.ProjectPointOnPerpendicular(vpiPoint).Offset;
        OptionEntry<CrestSagSelection> direction = new OptionEntry<CrestSagSelection>(CrestSagSelection.PIBase);
        if (aheadPI.PointEntry.Value.X < backPI.PointEntry.Value.X)
            {
            direction.Value = CrestSagSelection.ReversePIBase;
            }
        vpiPoint = line.GetPointAtDistanceOffset(line.Length / 2.0, 0.0).Coordinates;

        // Radius variant: a radius takes priority over a length. A zero or missing value means no
        // curve.
        if (pi.TransitionRule == null)
            {
            if (radius != null)
                {
                if (radius.Value == 0)
                    {
                    return;
                    }
                pi.TransitionRule = new ProfileCurveBetweenElementsRule(civilModel, backProfile, new DeltaZEntry(0), aheadProfile, new DeltaZEntry(0), null, null, radius, direction, verticalCurveType, new OptionEntry<TransitionExtendOrTrimElementOption>(TransitionExtendOrTrimElementOption.None), profileEntityFactory, constrainedPointFactory);
                }
            else if (length != null)
                {
                if (length.Value == 0)
                    {
                    return;
                    }
                pi.TransitionRule = new ProfileCurveBetweenElementsRule(civilModel, backProfile, new DeltaZEntry(0), aheadProfile, new DeltaZEntry(0), null, null, length, direction, verticalCurveType, new OptionEntry<TransitionExtendOrTrimElementOption>(TransitionExtendOrTrimElementOption.None), profileEntityFactory, constrainedPointFactory);
                }
            else
                {
                return; //No transition radius/lenght/vcParameter
                }

            if (intervalDefinitionRules != null)
                {
                IntervalDefinitionRule ahead = pi.TransitionRule.SetAheadElementExtendOrTrimRule(true);
                if (ahead != null)
                    {
                    intervalDefinitionRules.Add(ahead);
                    }

                IntervalDefinitionRule back = pi.TransitionRule.SetBackElementExtendOrTrimRule(true);
                if (back != null)
                    {
                    intervalDefinitionRules.Add(back);
                    }
                if (intervalDefinitionRules.Count == 0)
                    {
                    pi.TransitionRule = null;
                    return;
                    }
                }
            }
        else
            {
            // Same deletion rule as the K-value variant, with the radius in place of the K value.
            if ((radius != null && radius.Value == 0) || (length != null && length.Value == 0) || (radius == null && length == null))
                {
                //delete
                if (pi.TransitionRule.TargetProfileEntity != null)
                    {
                    objectspace.MarkForDeletion(pi.TransitionRule.TargetProfileEntity);
                    objectspace.PersistChanges(pi.TransitionRule.TargetProfileEntity);
                    }
                pi.TransitionRule = null;
                return;
                }
            pi.TransitionRule.CrestSagSelectionOption = direction;
            pi.TransitionRule.VerticalCurveTypeSelectionOption.Value = verticalCurveType.Value;
            if (radius != null)
                {
                pi.TransitionRule.SetRadius(radius);
                }
            if (length != null)
                {
                pi.TransitionRule.SetLength(length);
                }
            pi.TransitionRule.SetBackElement(backProfile);
            pi.TransitionRule.SetAheadElement(aheadProfile);
            if (aheadTransitionDefinition != null)
                {
                pi.TransitionRule.SetAheadTransitionDefinition(aheadTransitionDefinition);
                }
            if (backTransitionDefinition != null)
                {
                pi.TransitionRule.SetBackTransitionDefinition(backTransitionDefinition);
                }

            if (intervalDefinitionRules != null)
                {
                IntervalDefinitionRule ahead = pi.TransitionRule.SetAheadElementExtendOrTrimRule(true);
                if (ahead != null)
                    {
                    intervalDefinitionRules.Add(ahead);
                    }

                IntervalDefinitionRule back = pi.TransitionRule.SetBackElementExtendOrTrimRule(true);
                if (back != null)
                    {
                    intervalDefinitionRules.Add(back);
                    }
                if (intervalDefinitionRules.Count == 0)
                    {
                    if (pi.TransitionRule.TargetProfileEntity != null)
                        {
                        objectspace.MarkForDeletion(pi.TransitionRule.TargetProfileEntity);
                        objectspace.PersistChanges(pi.TransitionRule.TargetProfileEntity);
                        }
                    pi.TransitionRule = null;
                    }
                }
            }
        }

    /// <summary>
    /// Sets the profile curve between element rule for specified ProfileLine rules.
    /// </summary>
    /// <param name="objectspace">Object tracker</param>
    /// <param name="civilModel">Civil model</param>
    /// <param name="pi">VPI helper instance</param>
    /// <param name="index">Index of the VPI</param>
    /// <param name="length1">Right sighth Curve length</param>
    /// <param name="length2">Left sighth curve length</param>
    /// <param name="backTransitionDefinition">Back profile curve definition</param>
    /// <param name="aheadTransitionDefinition">Ahead profile curve definition</param>
    /// <param name="profileEntityFactory">Profile entity factory for line</param>
    /// <param name="constrainedPointFactory">constrained point entity factory for transition</param>
    /// <param name="intervalDefinitionRules">Collects the rules that need to be added to the object tracker</param>
    internal void SetTransitionRule(IObjectTracker objectspace, CivilModel civilModel, VPIHelper pi, int index, DistanceEntry length1, DistanceEntry length2, TransitionDefinition backTransitionDefinition, TransitionDefinition aheadTransitionDefinition, BaseProfileEntityFactory profileEntityFactory, IConstrainedPointEntity2dFactory constrainedPointFactory, List<Object> intervalDefinitionRules)
        {
        if (index == 0 || index == this.SortedPIsList.Count - 1)
            {
            return;
            }

        DPoint3d vpiPoint = pi.PointEntry.PointElement.Coordinates;
        ProfileEntity backProfile = pi.ProfileLineSegmentRule.TargetProfileEntity;
        ProfileEntity aheadProfile = pi.ProfileLineSegmentRule.TargetProfileEntity;

        VPIHelper backPI = this.SortedPIsList[index - 1] as VPIHelper;
        VPIHelper aheadPI = this.SortedPIsList[index + 1] as VPIHelper;
        aheadProfile = aheadPI.ProfileLineSegmentRule.TargetProfileEntity;
        Bentley.RalmeNo.LinearGeometry.LinearElement line = new ProfileLine(backPI.PointEntry.PointElement.Coordinates, aheadPI.PointEntry.PointElement.Coordinates);
        double offset = line.ProjectPointOnPerpendicular(vpiPoint).Offset;
        OptionEntry<CrestSagSelection> direction = new OptionEntry<CrestSagSelection>(CrestSagSelection.PIBase);
        if (aheadPI.PointEntry.Value.X < backPI.PointEntry.Value.X)
            {
            direction.Value = CrestSagSelection.ReversePIBase;
            }
        vpiPoint = line.GetPointAtDistanceOffset(line.Length / 2.0, 0.0).Coordinates;

        // Asymmetric variant: both lengths must not be null. A curve is built only when neither
        // length is zero, and the type is always forced to Asymmetric whatever the caller picked.
        if (pi.TransitionRule == null)
            {
            if (length1.Value == 0 || length2.Value == 0)
                {
                return;
                }

            pi.TransitionRule = new ProfileCurveBetweenElementsRule(civilModel, backProfile, new DeltaZEntry(0), aheadProfile, new DeltaZEntry(0), null, null, length1, length2, direction, new OptionEntry<VerticalCurveTypeSelection>(VerticalCurveTypeSelection.Asymmetric), new OptionEntry<TransitionExtendOrTrimElementOption>(TransitionExtendOrTrimElementOption.None), profileEntityFactory, constrainedPointFactory);

            if (intervalDefinitionRules != null)
                {
                IntervalDefinitionRule ahead = pi.TransitionRule.SetAheadElementExtendOrTrimRule(true);
                if (ahead != null)
                    {
                    intervalDefinitionRules.Add(ahead);
                    }

                IntervalDefinitionRule back = pi.TransitionRule.SetBackElementExtendOrTrimRule(true);
                if (back != null)
                    {
                    intervalDefinitionRules.Add(back);
                    }
                if (intervalDefinitionRules.Count == 0)
                    {
                    pi.TransitionRule = null;
                    return;
                    }
                }
            }
        else
            {
            // On update a zero length is passed on to the rule unchanged rather than deleting the
            // curve.
            pi.TransitionRule.CrestSagSelectionOption = direction;
            pi.TransitionRule.VerticalCurveTypeSelectionOption.Value = VerticalCurveTypeSelection.Asymmetric;
            pi.TransitionRule.SetLength1(length1);
            pi.TransitionRule.SetLength2(length2);
            pi.TransitionRule.SetBackElement(backProfile);
            pi.TransitionRule.SetAheadElement(aheadProfile);
            if (aheadTransitionDefinition != null)
                {
                pi.TransitionRule.SetAheadTransitionDefinition(aheadTransitionDefinition);
                }
            if (backTransitionDefinition != null)
                {
                pi.TransitionRule.SetBackTransitionDefinition(backTransitionDefinition);
                }

            if (intervalDefinitionRules != null)
                {
                IntervalDefinitionRule ahead = pi.TransitionRule.SetAheadElementExtendOrTrimRule(true);
                if (ahead != null)
                    {
                    intervalDefinitionRules.Add(ahead);
                    }

                IntervalDefinitionRule back = pi.TransitionRule.SetBackElementExtendOrTrimRule(true);
                if (back != null)
                    {
                    intervalDefinitionRules.Add(back);
                    }
                if (intervalDefinitionRules.Count == 0)
                    {
                    if (pi.TransitionRule.TargetProfileEntity != null)
                        {
                        objectspace.MarkForDeletion(pi.TransitionRule.TargetProfileEntity);
                        objectspace.PersistChanges(pi.TransitionRule.TargetProfileEntity);
                        }
                    pi.TransitionRule = null;
                    }
                }
            }
        }

    /// <summary>
    /// Update the Line Rule and the TransitionRule of a specific PI
    /// </summary>
    /// <param name="index">Index of the PI</param>
    internal void UpdateRules(int index)
        {
        this.UpdateLineToPntRule(index);
        this.UpdateTransitionRule(index);
        }

    /// <summary>
    /// Updates the line rule belonging with the given PI
    /// </summary>
    /// <param name="index">Index of the PI</param>
    internal void UpdateLineToPntRule(int index)
        {
        // Index 0 may have no line rule in some paths, so a missing rule is skipped rather than
        // rebuilt here.
        VPIHelper pi = this.SortedPIsList[index] as VPIHelper;
        if (pi.ProfileLineSegmentRule == null)
            {
            return;
            }

        PointEntry backPositionPoint = pi.PointEntry.ShallowCopy() as PointEntry;
        PointEntry aheadPositionPoint = pi.PointEntry.ShallowCopy() as PointEntry;
        SegmentDefinition newSegDef = new SegmentDefinition();

        if (index > 0)
            {
            backPositionPoint = (this.SortedPIsList[index - 1] as VPIHelper).PointEntry.ShallowCopy() as PointEntry;
            }

        newSegDef.SetStartPositionByPoint(backPositionPoint);

        // The rule kind follows the slope entry. A grade rule with a slope keeps its rule and only
        // updates the grade. A grade rule without a slope becomes a through-point rule. A
        // through-point rule that gains a slope becomes a grade rule.
        if (pi.SlopeEntry != null && pi.ProfileLineSegmentRule.ProfileLineRule is ProfileLineByOriginGradeRule)
            {
            pi.ProfileLineSegmentRule.ProfileLineRule.TargetGrade.Slope = pi.SlopeEntry.Value;
            SignedDistanceEntry distance = new SignedDistanceEntry(aheadPositionPoint.PointElement.Coordinates.X - backPositionPoint.PointElement.Coordinates.X);
            // A near-zero station difference would produce a zero-distance end, so the end is
            // fixed to the PI point instead, which keeps the line from being split into adjacent
            // logical lines.
            if (!ComparisonHelpers.DistancesNearEqual(0, distance.Value))
                {
                newSegDef.SetEndPositionByDistance(distance);
                }
            else
                { //Hack for not creating adjacent logical lines
                newSegDef.SetEndPositionByPoint(aheadPositionPoint);
                }
            }
        else if (pi.SlopeEntry == null && pi.ProfileLineSegmentRule.ProfileLineRule is ProfileLineByOriginGradeRule)
            {
            ProfileLineByOriginThroughPointRule newProfileLineRule = new ProfileLineByOriginThroughPointRule(pi.ProfileLineSegmentRule.ProfileLineRule.CivilModel, backPositionPoint, aheadPositionPoint);
            pi.ProfileLineSegmentRule.SetProfileLineRule(newProfileLineRule);
            newSegDef.SetStartPositionByPoint(backPositionPoint);
            newSegDef.SetEndPositionByPoint(aheadPositionPoint);
            }
        else if (pi.SlopeEntry != null)
            {
            ProfileLineByOriginGradeRule newProfileLineRule = new ProfileLineByOriginGradeRule(pi.ProfileLineSegmentRule.ProfileLineRule.CivilModel, backPositionPoint, pi.SlopeEntry);
            pi.ProfileLineSegmentRule.SetProfileLineRule(newProfileLineRule);
            SignedDistanceEntry distance = new SignedDistanceEntry(aheadPositionPoint.PointElement.Coordinates.X - backPositionPoint.PointElement.Coordinates.X);
            newSegDef.SetEndPositionByDistance(distance);
            }
        else
            {
            newSegDef.SetStartPositionByPoint(backPositionPoint);
            newSegDef.SetEndPositionByPoint(aheadPositionPoint);
            }

        pi.ProfileLineSegmentRule.SetSegmentDefinition(newSegDef);
        }

    /// <summary>
    /// Updates the transition rule belonging with the given PI
    /// </summary>
    /// <param name="index">Index of the PI</param>
    internal void UpdateTransitionRule(int index)
        {
        VPIHelper pi = this.SortedPIsList[index] as VPIHelper;
        if (pi.TransitionRule == null)
            {
            return;
            }

        // Only interior PIs carry curves, so the first and last PIs are skipped.
        if (index >= this.PICount - 1 || index < 1)
            {
            return;
            }

        ProfileEntity backLine = pi.ProfileLineSegmentRule.TargetProfileEntity;
        ProfileEntity aheadLine = pi.ProfileLineSegmentRule.TargetProfileEntity;
        // The ahead element comes from the next PI's line, matching how SetTransitionRule wires
        // it.
        aheadLine = (this.SortedPIsList[index + 1] as VPIHelper).ProfileLineSegmentRule.TargetProfileEntity;

        pi.TransitionRule.SetBackElement(backLine);
        pi.TransitionRule.SetAheadElement(aheadLine);
        }

    /// <summary>
    /// Gets the PI at the given index
    /// </summary>
    /// <param name="index">Index of the PI that needs to be returned</param>
    /// <returns>PI at the provided index</returns>
    public VPIHelper GetPI(int index)
        {
        return this.SortedPIsList[index] as VPIHelper;
        }

    /// <summary>
    /// Gets the count of the number of PIs in this
    /// </summary>
    public int PICount
        {
        get
            {
            // Treats a missing list as empty so callers can test the count safely.
            if (this.SortedPIsList == null)
                {
                return 0;
                }
            else
                {
                return this.SortedPIsList.Count;
                }
            }
        }

    /// <summary>
    /// Gets the list of PIs in the order they were added.
    /// </summary>
    public System.Collections.IList SortedPIsList
        {
        // The order of the list is the order in which PIs were added. Nothing re-sorts it by
        // station.
        get
            {
            return this.PiList;
            }
        }

    /// <summary>
    /// Constructs the ComplexProfileToProfilesRule.
    /// </summary>
    /// <param name="exist">Existing rule to update, or null to create a new one</param>
    /// <param name="factory">Profile entity factory for the complex</param>
    /// <returns>The constructed or updated rule, or null when there are fewer than two PIs</returns>
    public ComplexProfileToProfilesRule ConstructComplexProfileToProfilesRule(ComplexProfileToProfilesRule exist, BaseProfileEntityFactory factory)
        {
        DirectionLinearEntityPairSet profiles = new DirectionLinearEntityPairSet();
        List<ComplexRuleEntry.DirectionEnum> directionList = new List<ComplexRuleEntry.DirectionEnum>();

        // Fewer than two PIs give no line, so no complex is built.
        if (this.PICount <= 1)
            {
            return null;
            }
        else if (this.PICount == 2) //Only the line defined by the single PI exists
            {
            ProfileEntity[] profileAsArray = new ProfileEntity[1];
            ComplexRuleEntry.DirectionEnum[] directionAsArray = new ComplexRuleEntry.DirectionEnum[1];
            VPIHelper aheadPI = this.SortedPIsList[1] as VPIHelper;
            profileAsArray[0] = aheadPI.ProfileLineSegmentRule.TargetProfileEntity;
            directionAsArray[0] = ComplexRuleEntry.DirectionEnum.Forward;
            return new ComplexProfileToProfilesRule(m_model, profileAsArray, directionAsArray, factory);
            }
        for (int i = 1; i < this.SortedPIsList.Count; i++)
            {
            VPIHelper pi = this.SortedPIsList[i] as VPIHelper;
            ProfileEntity lineProfile = pi.ProfileLineSegmentRule.TargetProfileEntity;
            Bentley.RalmeNo.LinearGeometry.LinearElement baseGeometry = lineProfile.BaseGeometry;
            // Lines shorter than 1e-10 are left out, and so is any curve on the same PI, so
            // zero-length pieces never enter the complex.
            if (baseGeometry != null && baseGeometry.Length > 1e-10)
                {
                profiles.Add(new DirectionLinearEntityPair(ComplexRuleEntry.DirectionEnum.Forward, lineProfile));

                // The last PI's curve is never included, even if one is still set.
                if (i < this.SortedPIsList.Count - 1 && pi.TransitionRule != null && pi.TransitionRule.TargetProfileEntity != null)
                    {
                    profiles.Add(new DirectionLinearEntityPair(ComplexRuleEntry.DirectionEnum.Forward, pi.TransitionRule.TargetProfileEntity));
                    }
                }
            }
        ComplexProfileToProfilesRule constructedRule;
        // Reusing the existing rule keeps its identity and only replaces its members.
        if (exist == null)
            {
            constructedRule = new ComplexProfileToProfilesRule(m_model, profiles, factory);
            }
        else
            {
            exist.SetProfileEntity(profiles);
            constructedRule = exist;
            }
        return constructedRule;
        }

    internal System.Collections.IList PiList { get { return m_piList; } set { m_piList = value; } }

    #endregion

    }
}
