/*
 * Defines a geometric rule whose target is the part of a referenced linear entity that lies
 * between a start distance and an end distance. It also defines a controller that edits those
 * distances before they reach the rule. Each end is either EntireElement, meaning the reference's
 * own end, or GivenDistance, meaning a stored DistanceAlongEntry. The controller copies the rule's
 * entries into holders and clamps user input against the reference element's extent in
 * UpdateDistanceDefinition. It then builds a DistanceDefinition and either creates a rule or
 * pushes the definition to the existing one. The rule stores that definition through
 * SetDistanceDefinition, cuts the target in ConstructTarget, and after each evaluation can copy
 * station settings and equations from the reference to the target.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Keeps working holders for the distances and methods that are separate from the rule. The
    /// rule only changes when UpdateDistanceDefinition runs while the rule is enabled.
    /// </summary>
    public class LinElemToLinElemStartEndDistanceRuleController : GeometricRuleController<LinElemToLinElemStartEndDistanceRule>
    {
        /// <summary>
        /// Working copies of the rule's distance entries. After any constructor neither is null,
        /// because InitializeNullEntries fills a gap with a zero-valued entry.
        /// </summary>
        private EntryHolder<DistanceAlongEntry> m_startDistance;
        private EntryHolder<DistanceAlongEntry> m_endDistance;
        /// <summary>
        /// Reference element that every clamp is measured against. It is null when the rule's
        /// reference is not a LinearEntity2dInPlan, and then SetStartDistance, SetEndDistance and
        /// UpdateDistanceDefinition cannot run, because they dereference Element.
        /// </summary>
        private LinearEntity2dInPlan m_refElement;

        private TwoDSpace m_geometricSpace;

        /// <summary>
        /// Factory handed to a newly created rule in UpdateDistanceDefinition. It is only set by
        /// Install.
        /// </summary>
        private ILinearEntity2dFactory m_factory;
        private OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> m_startDistanceMethod;
        private OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> m_endDistanceMethod;
        /// <summary>
        /// Cached definition returned by CurrentDistanceDefinition. Each UpdateDistanceDefinition
        /// call replaces it completely.
        /// </summary>
        private DistanceDefinition m_distanceDefinition;
        /// <summary>
        /// When true, UpdateDistanceDefinition only caches the definition and never touches
        /// CurrentRule. Only the three-argument constructor can clear it, so a controller built
        /// with no arguments never creates or updates a rule.
        /// </summary>
        private bool m_disableCurrentRule = true;


        /// <summary>
        /// Starts with zero distances and EntireElement on both ends, with both distance holders
        /// marked active.
        /// </summary>
        public LinElemToLinElemStartEndDistanceRuleController()
        {
            InitializeNullEntries();
            InitEntries();
        }

        /// <summary>
        /// SetEntries reads from CurrentRule, so the base constructor must have stored the rule
        /// first. The finally block runs InitializeNullEntries even if SetEntries throws partway,
        /// so no holder is left null. The exception still propagates, and SetPassiveEntries is then
        /// skipped.
        /// </summary>
        public LinElemToLinElemStartEndDistanceRuleController(IObjectTracker objectSpace, LinElemToLinElemStartEndDistanceRule rule, bool disableCurrentRule)
            : base(objectSpace, rule)
        {
            m_geometricSpace = rule.TargetTwoDSpace;
            m_disableCurrentRule = disableCurrentRule;
            try
            {
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }
            SetPassiveEntries();
        }

        /// <summary>
        /// The factory stored here is what UpdateDistanceDefinition later passes to a new rule. The
        /// plan space becomes the value returned by GeometricSpace.
        /// </summary>
        public void Install(IObjectTracker objectSpace, CivilModel civilModel, PlanSpace planSpace, ILinearEntity2dFactory factory)
        {
            m_factory = factory;
            m_geometricSpace = planSpace;
            InstallInternal(objectSpace, civilModel);
        }

        public EntryHolder<DistanceAlongEntry> StartDistance
        {
            get { return m_startDistance; }
        }

        public EntryHolder<DistanceAlongEntry> EndDistance
        {
            get { return m_endDistance; }
        }

        public OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> StartDistanceMethod
        {
            get { return m_startDistanceMethod; }
        }
        
        public DistanceDefinitionMethod StartDistanceDefinitionMethodValue
        {
            get { return m_startDistanceMethod.Entry.Value; }
        }

        public OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>> EndDistanceMethod
        {
            get
            {
                return m_endDistanceMethod;
            }
        }

        public DistanceDefinitionMethod EndDistanceDefinitionMethodValue
        {
            get { return m_endDistanceMethod.Entry.Value; }
        }

        /// <summary>
        /// True selects EntireElement and false selects GivenDistance. Neither the distance value
        /// nor an already cached CurrentDistanceDefinition is rebuilt here.
        /// </summary>
        public void SetStartDistanceMethodByEntireElementToggle(bool value)
        {
            if (value)
                m_startDistanceMethod.Entry.Value = DistanceDefinitionMethod.EntireElement;
            else
                m_startDistanceMethod.Entry.Value = DistanceDefinitionMethod.GivenDistance;
        }

        public void SetEndDistanceMethodByEntireElementToggle(bool value)
        {
            if (value)
                m_endDistanceMethod.Entry.Value = DistanceDefinitionMethod.EntireElement;
            else
                m_endDistanceMethod.Entry.Value = DistanceDefinitionMethod.GivenDistance;
        }


        /// <summary>
        /// Built lazily from the current holders on first read and then reused. Once
        /// UpdateDistanceDefinition has run, it returns that call's definition instead.
        /// </summary>
        public DistanceDefinition CurrentDistanceDefinition
        {
            get 
            {
                if (m_distanceDefinition == null)
                {
                    DistanceDefinition def = new DistanceDefinition();
                    def.SetDistanceByStartDistance(m_startDistance.Entry, m_startDistanceMethod.Entry.Value);
                    def.SetDistanceByEndDistance(m_endDistance.Entry, m_endDistanceMethod.Entry.Value);
                    m_distanceDefinition = def;
                }
                return m_distanceDefinition; 
            }
        }

        /// <summary>
        /// Chooses the start method from a proposed value and rebuilds the definition, keeping the
        /// current end method. The start collapses to EntireElement with val zeroed when val is
        /// near the beginning, or at or before it while the method is GivenDistance. For example,
        /// with a beginning of 10 under GivenDistance, inputs of 10 or 4 give EntireElement and 25
        /// gives GivenDistance. UpdateDistanceDefinition then works from m_startDistance, not from
        /// val.
        /// </summary>
        public void SetStartDistance(DistanceAlongEntry val)
        {
            // Maps distance 0 along the reference element onto its base-distance scale, giving the
            // beginning that inputs are compared with.
            double ElementBegining = Element.AdjustDistanceAlongThisToDistanceAlongBase(0);
            if ((m_startDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance && val.Value <= ElementBegining) || ComparisonHelpers.DistancesNearEqual(val.Value, ElementBegining))
            {
                val.Value = 0;
                UpdateDistanceDefinition(DistanceDefinitionMethod.EntireElement, m_endDistanceMethod.Entry.Value);
            }
            else
                UpdateDistanceDefinition(DistanceDefinitionMethod.GivenDistance, m_endDistanceMethod.Entry.Value);
        }

        /// <summary>
        /// Clamps a proposed end to the element's end, then chooses the end method. With an end of
        /// 100, an input of 130 or one within tolerance of 100 becomes exactly 100. Under
        /// GivenDistance that switches the end to EntireElement, while 60 stays GivenDistance.
        /// Under EntireElement any input, clamped or not, is passed on as GivenDistance.
        /// </summary>
        public void SetEndDistance(DistanceAlongEntry val)
        {
            // The end is the length of the extended interval geometry, mapped onto the same
            // base-distance scale used for the beginning.
            double ElementEnd = Element.AdjustDistanceAlongThisToDistanceAlongBase(Element.BaseIntervalExtendedGeometry.Length);

            if (val.Value > ElementEnd || ComparisonHelpers.DistancesNearEqual(val.Value, ElementEnd))
                val.Value = ElementEnd;

            if (m_endDistanceMethod.Entry.Value == DistanceDefinitionMethod.GivenDistance && val.Value >= ElementEnd)
            {
                val.Value = ElementEnd;
                UpdateDistanceDefinition(m_startDistanceMethod.Entry.Value, DistanceDefinitionMethod.EntireElement);
            }
            else
                UpdateDistanceDefinition(m_startDistanceMethod.Entry.Value, DistanceDefinitionMethod.GivenDistance);
        }

        public void SetReferenceElement(LinearEntity2dInPlan referenceElement)
        {
            m_refElement = referenceElement;
        }

        public override void UpdateRule()
        {
        }

        /// <summary>
        /// Builds a fresh DistanceDefinition from the holders, normalising each end first and
        /// writing the clamped values back into the holders. For a beginning of 10 and an end of
        /// 110, GivenDistance starts of 5, 10 or 120 are reset to 0 as EntireElement, while 40
        /// stays. A GivenDistance end at or near 110, or past it, becomes EntireElement with the
        /// value 110.
        /// </summary>
        public void UpdateDistanceDefinition(DistanceDefinitionMethod startDefMethod, 
            DistanceDefinitionMethod endDefMethod)
        {
            DistanceDefinition distanceDefinition = new DistanceDefinition();
            double ElementBegining = Element.AdjustDistanceAlongThisToDistanceAlongBase(0);
            switch (startDefMethod)
            {
                case DistanceDefinitionMethod.EntireElement:
                    // An EntireElement start stores the element's mapped beginning in the holder
                    // rather than zero.
                    m_startDistance.Entry.Value = ElementBegining;
                    distanceDefinition.SetDistanceByStartDistance(m_startDistance.Entry, startDefMethod);
                    break;
                case DistanceDefinitionMethod.GivenDistance:
                    {
                        double ElementEnd = Element.AdjustDistanceAlongThisToDistanceAlongBase(Element.BaseIntervalExtendedGeometry.Length);
                        if (m_startDistance.Entry.Value < ElementBegining || ComparisonHelpers.DistancesNearEqual(m_startDistance.Entry.Value, ElementBegining) || m_startDistance.Entry.Value > ElementEnd)
                        {
                            m_startDistance.Entry.Value = 0;
                            startDefMethod = DistanceDefinitionMethod.EntireElement;
                        }
                        distanceDefinition.SetDistanceByStartDistance(m_startDistance.Entry, startDefMethod);
                        break;
                    }
            }

            switch (endDefMethod)
            {
                case DistanceDefinitionMethod.EntireElement:
                    // An EntireElement end stores the length of Element.BaseGeometry as its value.
                    m_endDistance.Entry.Value = Element.BaseGeometry.Length;
                    distanceDefinition.SetDistanceByEndDistance(m_endDistance.Entry, endDefMethod);
                    break;
                case DistanceDefinitionMethod.GivenDistance:
                    {
                        double ElementEnd = Element.AdjustDistanceAlongThisToDistanceAlongBase(Element.BaseIntervalExtendedGeometry.Length);
                        if (m_endDistance.Entry.Value > ElementEnd || ComparisonHelpers.DistancesNearEqual(m_endDistance.Entry.Value, ElementEnd))
                        {
                            endDefMethod = DistanceDefinitionMethod.EntireElement;
                            m_endDistance.Entry.Value = ElementEnd;
                        }
                        distanceDefinition.SetDistanceByEndDistance(m_endDistance.Entry, endDefMethod);
                        break;
                    }
            }
            // The cache is replaced before the rule is touched, so CurrentDistanceDefinition
            // reflects this call even when the rule is disabled.
            m_distanceDefinition = distanceDefinition;
            
            // With the rule enabled, the first call creates a rule over Element that owns its
            // target, with no geometric space override and the stored factory. Later calls push
            // the new definition into the existing rule.
            if (CurrentRule == null && !m_disableCurrentRule)
                CurrentRule = new LinElemToLinElemStartEndDistanceRule(CivilModel, null, Element, distanceDefinition, m_factory, true);
            else if (!m_disableCurrentRule)
                CurrentRule.SetDistanceDefinition(distanceDefinition);
        }

        /// <summary>
        /// Fills only holders that are still null, so values already copied from the rule by
        /// SetEntries are kept. New method holders default to EntireElement and new distance
        /// holders to 0.
        /// </summary>
        private void InitializeNullEntries()
        {
            if (m_startDistance == null)
            {
                m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0, 4));
            }

            if (m_endDistance == null)
            {
                m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0, 4));
            }

            if (m_startDistanceMethod == null)
                m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement));

            if (m_endDistanceMethod == null)
                m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement));

            if (CurrentRule != null)
            {
                GeometricSpace space = CurrentRule.TargetTwoDSpace;
            }
        }

        private void InitEntries()
        {
            m_startDistance.IsPassive = false;
            m_endDistance.IsPassive = false;
        }

        /// <summary>
        /// Copies the rule's current state into fresh holders, replacing any held before. Distance
        /// holders wrap ShallowCopy results of the rule's entries rather than the entries
        /// themselves. A missing start defaults to 0.
        /// </summary>
        private void SetEntries()
        {
            m_startDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(CurrentRule.StartDistanceMethod);
            m_endDistanceMethod = new OptionEntryHolder<OptionEntry<DistanceDefinitionMethod>>(CurrentRule.EndDistanceMethod);
            m_refElement = CurrentRule.LinearElementReference as LinearEntity2dInPlan;

            if (CurrentRule.StartDistance != null)
                m_startDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)CurrentRule.StartDistance.ShallowCopy());
            else
                m_startDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(0, 4));

            if (CurrentRule.EndDistance != null)
                m_endDistance = new EntryHolder<DistanceAlongEntry>((DistanceAlongEntry)CurrentRule.EndDistance.ShallowCopy());
            else
            {
                // With no stored end distance, the end defaults to the full length of the
                // referenced geometry, or 0 when there is no 2d reference.
                double TargetElementLength = 0.0;
                if (CurrentRule.LinearElementReference is LinearEntity2d)
                    TargetElementLength = ((LinearEntity2d)CurrentRule.LinearElementReference).Geometry.Length;
                m_endDistance = new EntryHolder<DistanceAlongEntry>(new DistanceAlongEntry(TargetElementLength, 4));
            }
            
            // Marks both new distance holders active, as the parameterless constructor does.
            InitEntries();
        }

        private void SetPassiveEntries()
        {
            if (TargetElement == null) return;

            UpdatePassiveEntries();
        }

        /// <summary>
        /// Null unless a rule is present and its target entity exists with State.Valid. Otherwise
        /// it returns that target's base geometry.
        /// </summary>
        public LinearElement TargetElement
        {
            get
            {
                if (CurrentRule == null || CurrentRule.TargetLinearEntity == null || CurrentRule.TargetLinearEntity.State != State.Valid)
                    return null;

                return CurrentRule.TargetLinearEntity.BaseGeometry;
            }
        }
        public LinearEntity2dInPlan Element { get { return m_refElement; } }

        /// <summary>
        /// Refreshes the holders from CurrentRule with the same copy-then-fill sequence as the rule
        /// constructor. The finally block again guarantees non-null holders if copying throws.
        /// </summary>
        protected override void UpdateEntries()
        {
            try
            {
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }
            SetPassiveEntries();
        }

        private void UpdatePassiveEntries()
        {
            LinearElement elem = TargetElement;
        }

      

        public override GeometricSpace GeometricSpace
        {
            get
            {
                return m_geometricSpace;
            }
        }

    }

    /// <summary>
    /// Rule whose target geometry is a cut of one referenced linear entity, stored under
    /// ReferenceTag.ReferencedElement, between the start and end distances held as entries.
    /// </summary>
    public class LinElemToLinElemStartEndDistanceRule : BaseLinElemHorizontalRule, IGeometryTagProvider
    {
        /// <summary>
        /// Returned by OverrideGeometricSpace. It may be null, since the controller passes null
        /// when it creates a rule.
        /// </summary>
        private GeometricSpace m_overrideGeometricSpace;
        /// <summary>
        /// Enables CopyStationEquations. It stays false unless an eight-argument constructor or the
        /// CopyStationing setter sets it.
        /// </summary>
        private bool m_copyStationing = false;

        protected LinElemToLinElemStartEndDistanceRule()
        {
        }

        internal static LinElemToLinElemStartEndDistanceRule Create()
        {
            LinElemToLinElemStartEndDistanceRule rule = new LinElemToLinElemStartEndDistanceRule();
            return rule;
        }

        /// <summary>
        /// Order matters in each constructor. The reference is registered first because
        /// SetDistanceDefinition reads LinearElementReference to place constrained points, and the
        /// geometry is created last, once the distances exist.
        /// </summary>
        public LinElemToLinElemStartEndDistanceRule(CivilModel civilModel, GeometricSpace geometricSpace, LinearEntity reference,
            DistanceDefinition distanceDefinition, LinearEntity2d template, bool targetIsOwned)
            : base(civilModel)
        {
            m_overrideGeometricSpace = geometricSpace;
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedElement, reference);

            SetDistanceDefinition(distanceDefinition);

            CreateGeometry(template, targetIsOwned);
        }

        //Overloaded constructor to take an ILinearEntity2dFactory and will return a LinearEntity2d of the type specified by the factory
        public LinElemToLinElemStartEndDistanceRule(CivilModel civilModel, GeometricSpace geometricSpace, LinearEntity reference,
            DistanceDefinition distanceDefinition, ILinearEntity2dFactory factory, bool targetIsOwned)
            : base(civilModel)
        {
            m_overrideGeometricSpace = geometricSpace;
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedElement, reference);
            // Only this overload substitutes an empty DistanceDefinition for null. The others hand
            // the argument straight to SetDistanceDefinition, which dereferences it.
            if (distanceDefinition == null)
            SetDistanceDefinition(new DistanceDefinition());
            else
                SetDistanceDefinition(distanceDefinition);
            CreateGeometry(factory, targetIsOwned);
        }
        // Overloaded constructor to take isRefMandatory which lets us decide whether the generated rule should be mandatory or not based on Reference Mandatory Bool
        public LinElemToLinElemStartEndDistanceRule(CivilModel civilModel, GeometricSpace geometricSpace, LinearEntity reference,
            DistanceDefinition distanceDefinition, LinearEntity2d template, bool targetIsOwned, bool isRefMandatory, bool copyStationing)
            : base(civilModel)
        {
            m_overrideGeometricSpace = geometricSpace;
            if(isRefMandatory) // if TRUE - Add the reference as MANDATORY 
                AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedElement, reference);
            else // else ADD the reference as NOTMANDATORY
                AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferencedElement, reference, false);
            
            SetDistanceDefinition(distanceDefinition);
            m_copyStationing = copyStationing;
            CreateGeometry(template, targetIsOwned);
        }

        //Overloaded constructor to take an ILinearEntity2dFactory and will return a LinearEntity2d of the type specified by the factory
        public LinElemToLinElemStartEndDistanceRule(CivilModel civilModel, GeometricSpace geometricSpace, LinearEntity reference,
            DistanceDefinition distanceDefinition, ILinearEntity2dFactory factory, bool targetIsOwned, bool isRefMandatory, bool copyStationing)
            : base(civilModel)
        {
            m_overrideGeometricSpace = geometricSpace;
            if (isRefMandatory) // if TRUE - Add the reference as MANDATORY 
                AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedElement, reference);
            else // else ADD the reference as NOTMANDATORY
                AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferencedElement, reference, false);
            SetDistanceDefinition(distanceDefinition);
            m_copyStationing = copyStationing;
            CreateGeometry(factory, targetIsOwned);
        }

        /// <summary>
        /// Keys under which the distances are stored with AddEntry and read with GetEntry.
        /// SetDistanceDefinition treats a null from the properties below as meaning no entry has
        /// been added yet.
        /// </summary>
        public enum EntryTag : int
        {
            StartDistance = 1,
            EndDistance = 2
        }

        private enum ReferenceTag : int
        {
            ReferencedElement = 0
        }

        /// <summary>
        /// Keys for the constrained points placed on the reference at the given start and end
        /// distances.
        /// </summary>
        private enum TargetTag : int
        {
            StartConstrainedPoint = 1,
            EndConstrainedPoint = 2
        }

        public DistanceAlongEntry StartDistance
        {
            get { return (DistanceAlongEntry)GetEntry((uint)EntryTag.StartDistance); }
        }

        public DistanceAlongEntry EndDistance
        {
            get { return (DistanceAlongEntry)GetEntry((uint)EntryTag.EndDistance); }
        }

        public LinearEntity LinearElementReference
        {
            get { return GetReferenceEntity<LinearEntity>((uint)ReferenceTag.ReferencedElement); }
        }

        /// <summary>
        /// Both methods start as EntireElement, so a fresh rule covers the whole reference until a
        /// definition says otherwise.
        /// </summary>
        OptionEntry<DistanceDefinitionMethod> m_startDistanceMethod = new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement);
        public OptionEntry<DistanceDefinitionMethod> StartDistanceMethod
        {
            get { return m_startDistanceMethod; }
            set { m_startDistanceMethod = value; }
        }

        OptionEntry<DistanceDefinitionMethod> m_endDistanceMethod = new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement);
        public OptionEntry<DistanceDefinitionMethod> EndDistanceMethod
        {
            get { return m_endDistanceMethod; }
            set { m_endDistanceMethod = value; }
        }

        public bool CopyStationing
        {
            get { return m_copyStationing; }
            set { m_copyStationing = value; }
        }

        /// <summary>
        /// Stores a definition on the rule, end first and then start. For each end that has a value
        /// and a method other than EntireElement, the first call adds a shallow-copied entry and a
        /// constrained point on the reference at that distance; later calls only overwrite the
        /// value. The end point is placed for any LinearEntity2dInPlan reference, the start point
        /// only when that reference lies in a PlanSpace. An EntireElement method leaves any stored
        /// entry as it is, while the method itself is always copied.
        /// </summary>
        public void SetDistanceDefinition(DistanceDefinition distanceDefinition)
        {
            LinearEntity2dInPlan refElement = LinearElementReference as LinearEntity2dInPlan;

            if ((distanceDefinition.EndDistance != null) && (distanceDefinition.EndDistanceMethod != DistanceDefinitionMethod.EntireElement))
            {
                if (EndDistance == null)
                {
                    AddEntry((uint)EntryTag.EndDistance, distanceDefinition.EndDistance.ShallowCopy());
                    if (refElement != null)
                    {
                        // The point at that distance with zero offset becomes the constrained
                        // point's position.
                        DPoint3d pnt = refElement.BaseGeometry.GetPointAtDistanceOffset(distanceDefinition.EndDistance.Value, 0.0).Coordinates;
                        AddConstrainedPoint((int)TargetTag.EndConstrainedPoint, refElement, pnt, distanceDefinition.EndDistance.Parameter);
                    }
                }
                else
                    EndDistance.Value = distanceDefinition.EndDistance.Value;
            }
            EndDistanceMethod.Value = distanceDefinition.EndDistanceMethod;
            if ((distanceDefinition.StartDistance != null) && (distanceDefinition.StartDistanceMethod != DistanceDefinitionMethod.EntireElement))
            {
                if (StartDistance == null)
                {
                    AddEntry((uint)EntryTag.StartDistance, distanceDefinition.StartDistance.ShallowCopy());
                    if (refElement != null && refElement.GeometricSpace is PlanSpace)
                    {
                        DPoint3d pnt = refElement.BaseGeometry.GetPointAtDistanceOffset(distanceDefinition.StartDistance.Value, 0.0).Coordinates;
                        AddConstrainedPoint((int)TargetTag.StartConstrainedPoint, refElement, pnt, distanceDefinition.StartDistance.Parameter);
                    }
                }
                else
                    StartDistance.Value = distanceDefinition.StartDistance.Value;
            }
            StartDistanceMethod.Value = distanceDefinition.StartDistanceMethod;
        }

        /// <summary>
        /// Swaps the reference for referenceElement. When no reference resolves, it clears the slot
        /// and adds referenceElement as non-mandatory. It then calls UpdateGeometry.
        /// </summary>
        public void SetReferenceGeometry(LinearEntity2d referenceElement)
        {
            if (LinearElementReference != null)
                ReplaceReferenceEntity((uint)ReferenceTag.ReferencedElement, LinearElementReference, referenceElement);
            else
            {
                RemoveReferenceEntity((uint)ReferenceTag.ReferencedElement, null);
                AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferencedElement, referenceElement, false);
            }
            UpdateGeometry();
        }

        /// <summary>
        /// Only complex elements are replaced, by a newly built complex with numbered parts. Any
        /// other element keeps its object and its UserData.
        /// </summary>
        private void SetGeometryUserData(ref LinearElement elem)
        {
            LinearComplex complex = elem as LinearComplex;
            if (complex != null)
            {
                int pos = 1;
                elem = SetComplexGeometryUserData(complex, ref pos);
            }
        }

        /// <summary>
        /// Rebuilds a complex depth-first, giving each non-complex part a UserData number taken
        /// from pos. Because pos is shared by ref, the numbering carries across nesting levels. For
        /// a complex of a line and a nested complex of an arc and a line, the parts get 1, 2 and 3.
        /// The leaf objects themselves are modified, and closed complexes are rebuilt as
        /// ClosedLinearComplex so closure is kept.
        /// </summary>
        private LinearElement SetComplexGeometryUserData(LinearComplex elem, ref int pos)
        {
            List<LinearElement> list = new List<LinearElement>();
            foreach (LinearElement basicElem in elem)
            {
                LinearComplex complex = basicElem as LinearComplex;
                if (complex != null)
                {
                    list.Add(SetComplexGeometryUserData(complex, ref pos));
                    continue;
                }
                basicElem.UserData = pos++;
                list.Add(basicElem);
            }
            if (elem is ILinearClosed)
                return new ClosedLinearComplex(list.ToArray());
            else
                return new LinearComplex(list.ToArray());
        }

        /// <summary>
        /// Cuts the reference's plan geometry between the start and end distances. EntireElement
        /// ends use 0 and the length, swapped when ReverseStatus is set. Given distances on a
        /// LinearEntity2d are first mapped from base distance to extended distance. Returns null
        /// without a reference, without plan geometry, or when the start lands at or past the
        /// length.
        /// </summary>
        protected override LinearElement ConstructTarget()
        {
            LinearEntity elemEnt = LinearElementReference;
            if (elemEnt == null)
                return null;
            LinearEntity2d elem2d = elemEnt as LinearEntity2d;
            LinearElement elem = elemEnt.PlanGeometry;
            if (elem == null)
                return null;
            LinearElement target = null;
            // The parts are numbered before cutting. elem may be replaced by a rebuilt complex
            // here, which is why the length is read afterward.
            SetGeometryUserData(ref elem);
            double distAlongStart, distAlongEnd;
            double targetLength = elem.Length;
            if (StartDistanceMethod.Value == DistanceDefinitionMethod.EntireElement)
                distAlongStart = ReverseStatus ? elem.Length : 0;
            else if (elem2d != null)// for LinearEntity2d, target user input distances are relative to it's base intervals.                
                distAlongStart = elem2d.AdjustDistanceAlongBaseToDistanceAlongExtended(StartDistance.Value);// targeting native element
            else
                distAlongStart = StartDistance.Value;// currVal                

            if (EndDistanceMethod.Value == DistanceDefinitionMethod.EntireElement)
                distAlongEnd = ReverseStatus ? 0 : elem.Length;
            else if (elem2d != null)// for LinearEntity2d, target user input distances are relative to it's base intervals.
                distAlongEnd = elem2d.AdjustDistanceAlongBaseToDistanceAlongExtended(EndDistance.Value);// targeting native element
            else
                distAlongEnd = EndDistance.Value;
            
            bool reverseTarget = false;

            // When both ends lie beyond the element, the whole element is used: with a length of
            // 100, a start of 120 and an end of 150 become 0 and 100.
            if (distAlongStart >= targetLength && distAlongEnd > targetLength)
            {
                distAlongStart = 0;
                distAlongEnd = targetLength;
            }

            // After that, an end past the length is clamped to it, and a start past the length or
            // before the element's first distance-along is reset to 0.
            if (distAlongEnd > targetLength)
                distAlongEnd = targetLength;

            if (distAlongStart > targetLength || distAlongStart < elem.StartPoint.DistanceAlong)
                distAlongStart = 0;

            // A reversed range is swapped and marked, so the cut is flipped at the end. A start of
            // 80 and an end of 30 cut 30 to 80, then reverse the result. EntireElement with
            // ReverseStatus arrives here as the length and 0.
            if (distAlongStart > distAlongEnd)
            {
                double temp = distAlongStart;
                distAlongStart = distAlongEnd;
                distAlongEnd = temp;
                reverseTarget = true;
            }
            // This also catches a zero-length element, where a start of 0 equals the length of 0.
            if (distAlongStart >= targetLength)
                return null;
            // The plain cut is used when the range lies within 0 and the length. After the clamps
            // above, only a negative start sends control to the extended element.
            if (distAlongStart >= 0 && distAlongEnd <= elem.Length)
                target = elem.GetPartialByDistances(distAlongStart, distAlongEnd);
            else
            {
                // The extended element is cut at distances shifted by the distance at which the
                // original start point projects onto it, so a negative start reaches into the
                // extension. Both entries must exist, otherwise target stays null.
                LinearElement extElement = Helpers.ExtendElement(elem);
                if (StartDistance != null && EndDistance != null)
                {
                    // Project the starting point for the targeted element onto the perpendicular curve computed to find its incremental distance
                    double currPerpDist = extElement.ProjectPointOnPerpendicular(elem.StartPoint.Coordinates).DistanceAlong;
                    distAlongStart += currPerpDist;
                    distAlongEnd += currPerpDist;
                    target = extElement.GetPartialByDistances(distAlongStart, distAlongEnd);
                }
            }

            // Results that implement IReversible are flipped in place. Others are wrapped in a
            // one-element complex, reversed, and the reversed part is taken back out.
            if (reverseTarget && target != null)
            {
                IReversible revTarget = target as IReversible;
                if (revTarget != null)
                    revTarget.Reverse();
                else
                {
                    LinearComplex complex = new LinearComplex(new LinearElement[] { target });
                    complex.Reverse();
                    target = complex.GetSubLinearElements()[0];
                }
            }
            return target;
        }

        List<GeometryTagBucket> GetValidGeometryTags()
        {
            return null;
        }


        List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags()
        {
            return GetValidGeometryTags();
        }

        LinearElement IGeometryTagProvider.GetGeometryFromTag(GeometryTag tag)
        {
            return null;
        }

        protected override GeometricSpace OverrideGeometricSpace
        {
            get
            {
                return m_overrideGeometricSpace;
            }
        }

        /// <summary>
        /// Every 2d reference is read through its interval geometry.
        /// </summary>
        protected override Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
        {
            return Linear2dReferenceInterest.IntervalGeometry;
        }

        /// <summary>
        /// Only a missing reference is reported.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            if (LinearElementReference == null)
                report.AddLog(false, this, "LinearElementReference is undefined");
        }

        IEnumerable<Entity> BaseInternalReferencedEntities
        {
            get
            {
                return base.InternalReferencedEntities;
            }
        }

        /// <summary>
        /// Yields the base set unchanged, one entity at a time, through
        /// BaseInternalReferencedEntities.
        /// </summary>
        protected override IEnumerable<Entity> InternalReferencedEntities
        {
            get
            {
                foreach (Entity entity in BaseInternalReferencedEntities)
                    yield return entity;
            }
        }

        /// <summary>
        /// Passes no object space, so a target stationing whose source has none is reset to a start
        /// of 0 rather than deleted.
        /// </summary>
        public void CopyStationEquations()
        {
            CopyStationEquations(null);
        }

        /// <summary>
        /// Mirrors the reference's stationing onto the target when copying is enabled and both are
        /// LinearEntity2dInPlan. An existing target stationing is marked for deletion when the
        /// source has none and an object space is given. Otherwise it is cleared of equations and
        /// reset to the source's start station and distance, or to 0 when the source has none. A
        /// target without stationing gets one created from the source's start values and method.
        /// Each source equation is then added to the target.
        /// </summary>
        private void CopyStationEquations(IObjectTracker objectSpace)
        {
            if (m_copyStationing)
            {
                LinearEntity2dInPlan sourceEntity = LinearElementReference as LinearEntity2dInPlan;
                if (sourceEntity != null)
                {
                    LinearEntity2dInPlan targetEntity = TargetLinearEntity as LinearEntity2dInPlan;
                    if (targetEntity != null)
                    {
                        if (targetEntity.StationingEntity != null)
                        {

                            // If station start is set to entire element or origin, then remove the stationing entity.
                            if (sourceEntity.StationingEntity == null && objectSpace != null)
                            {
                                objectSpace.MarkForDeletion(targetEntity.StationingEntity);
                            }
                            else
                            {
                                // remove all of the ones that exist
                                int stationEquationCount = targetEntity.StationingEntity.StationEquationCount;
                                // Removes from the last index down, so the indices still to be
                                // removed stay valid while the count shrinks.
                                for (int nStationEquation=stationEquationCount-1; nStationEquation>=0; nStationEquation--)
                                {
                                    targetEntity.StationingEntity.RemoveStationEquation(nStationEquation);
                                }

                                // set station start reset to origin
                                targetEntity.StationingEntity.StationRule.StartStationEntry.Value = 0;
                                targetEntity.StationingEntity.StationRule.StartDistanceEntry.Value = 0;

                                if (sourceEntity.StationingEntity != null)
                                {
                                    // set station start based on sourceEntity value
                                    targetEntity.StationingEntity.StationRule.StartStationEntry.Value = sourceEntity.StationingEntity.StationRule.StartStationEntry.Value;
                                    targetEntity.StationingEntity.StationRule.StartDistanceEntry.Value = sourceEntity.StationingEntity.StationRule.StartDistanceEntry.Value;
                                }
                            }

                        }
                        else
                        {
                            if (sourceEntity.StationingEntity != null)
                            {
                                StationEntry startStation = StationEntry.CreateForUI(sourceEntity.StationingEntity.StationRule.StartStationEntry.Value, targetEntity);
                                DistanceAlongEntry startDistance = DistanceAlongEntry.CreateForUI(sourceEntity.StationingEntity.StationRule.StartDistanceEntry.Value); 
                                targetEntity.AddStationing(startDistance, startStation, sourceEntity.StationingEntity.StationingMethod);
                            }
                        }


                        if (sourceEntity.StationingEntity != null)
                        {

                            // copy over all station equations on start entity
                            int sourceStationEquationCount = sourceEntity.StationingEntity.StationEquationCount;
                            // Equations are added in source order, each with a new distance entry
                            // created from the source value rather than the source's own entry.
                            for (int nStationEquation = 0; nStationEquation < sourceStationEquationCount; nStationEquation++)
                            {
                                StationEquation sourceStationEquation = sourceEntity.StationingEntity.GetStationEquation(nStationEquation);

                                DistanceAlongEntry distance = DistanceAlongEntry.CreateForUI(sourceStationEquation.DistanceAlongEntryReference.Value);
                                targetEntity.StationingEntity.AddStationEquation(distance, sourceStationEquation.EquivalentStation, sourceStationEquation.Name);
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Stationing is copied only after the base evaluation, so it is applied to the target that
        /// evaluation just produced.
        /// </summary>
        protected override void EvaluateTarget(IObjectTracker objectSpace)
        {
            base.EvaluateTarget(objectSpace);
            CopyStationEquations(objectSpace);
        }
    }
}
