/*
 * Builds a vertical curve in a profile that joins a back element to an ahead element. The curve is
 * a symmetric parabola, a pair of asymmetric parabolas, or a circular arc, chosen by the
 * curve-type option. The defining values are rule entries: one shared tag holds a single length,
 * K-value, radius or through-point entry, and two more tags hold the asymmetric lengths; typed
 * getters tell them apart by entry type, and setters swap in shallow copies. ConstructTarget
 * resolves the crest/sag option, runs the matching solver, narrows the candidates to one and
 * writes its ends into the back and ahead constrained points. The crest/sag option object is held
 * by reference and is written back when a through-point solution decides the curve direction. The
 * Get... accessors read the solved target entity afterwards and return null or zero when it is not
 * valid or has another shape.
 */
using System;
using System.Collections.Generic;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
    public class ProfileCurveBetweenElementsRule : ProfileTransitionRule
    {
        /// <summary>
        /// Chooses which of several tangent solutions to keep. In the solvers, Crest and Sag take
        /// the first matching solution, and Crest2 and Sag2 take a later one or one built with back
        /// and ahead swapped. ConstructTarget turns PIBase and ReversePIBase into Crest or Sag by
        /// comparing the two line slopes before any solver runs.
        /// </summary>
        public enum CrestSagSelection
        {
            Crest = 1,
            Sag = 2,
            Crest2 = 3,
            Sag2 = 4,
            PIBase = 5,
            ReversePIBase = 6,
        }

        /// <summary>
        /// Selects the solver in ConstructTarget: Asymmetric and Circular each have their own
        /// method, and any other value, Parabola included, goes to the symmetric parabola branch.
        /// </summary>
        public enum VerticalCurveTypeSelection
        {
            Parabola = 1,
            Asymmetric = 2,
            Circular = 3,
        }

        /// <summary>
        /// Keys for the rule entries. The first tag is shared: whichever of length, VC parameter,
        /// radius or through point was supplied sits there alone, and the typed properties below
        /// recover it by testing the entry's type. The other two tags hold the lengths that only
        /// ConstructAsymmetrical reads.
        /// </summary>
        private enum EntryTag
        {
            LengthOrRadiusOrKValueOrThruPoint = 12,
            TwoLengths1 = 13,
            TwoLengths2 = 14,
        }

        /// <summary>
        /// Defaults used only by the protected constructor. The public constructors replace both
        /// fields with the caller's option objects, not copies, so a Value written later by the
        /// through-point solvers is visible to the caller.
        /// </summary>
        private OptionEntry<CrestSagSelection> m_crestSagSelection = new OptionEntry<CrestSagSelection>(CrestSagSelection.Crest);
        private OptionEntry<VerticalCurveTypeSelection> m_verticalCurveTypeSelection = new OptionEntry<VerticalCurveTypeSelection>(VerticalCurveTypeSelection.Parabola);

        protected ProfileCurveBetweenElementsRule()
        {
        }

        /// <summary>
        /// Returns an instance with the default options and no entries, exactly as the protected
        /// constructor leaves it.
        /// </summary>
        internal static ProfileCurveBetweenElementsRule Create()
        {
            return new ProfileCurveBetweenElementsRule();
        }

        /// <summary>
        /// Every public constructor uses the same order: optional snap points, a shallow copy of
        /// the defining entry under its tag, the two option objects, and CreateGeometry last, so
        /// all inputs the solver reads are in place before geometry is built. This overload stores
        /// one length for a symmetric curve.
        /// </summary>
        public ProfileCurveBetweenElementsRule(CivilModel civilModel, LinearEntity2d backReference, DeltaZEntry backOffset, LinearEntity2d aheadReference, DeltaZEntry aheadOffset, PointEntry backSnapPoint, PointEntry aheadSnapPoint, DistanceEntry length, OptionEntry<CrestSagSelection> crestSagSelection, OptionEntry<VerticalCurveTypeSelection> verticalCurveTypeSelection, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption, BaseProfileEntityFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory) :
            base(civilModel, backReference, backOffset, new TransitionDefinition(), aheadReference, aheadOffset, new TransitionDefinition(), truncateOption, constrainedPointEntity2dFactory)
        {
            if (backSnapPoint != null)
                SetBackComponentSnapPoint(backSnapPoint);
            if (aheadSnapPoint != null)
                SetAheadComponentSnapPoint(aheadSnapPoint);
            // Stores a copy, not the caller's entry; the Set... methods then compare against this
            // stored object to decide whether a replacement is needed.
            AddEntry((uint) EntryTag.LengthOrRadiusOrKValueOrThruPoint, length.ShallowCopy());
            m_crestSagSelection = crestSagSelection;
            m_verticalCurveTypeSelection = verticalCurveTypeSelection;
            CreateGeometry(factory, false);
        }
        
        /// <summary>
        /// Same sequence with a VC parameter (K-value). The parabola solver gives it a sign by
        /// crest or sag, and the circular solver uses it directly as the arc radius.
        /// </summary>
        public ProfileCurveBetweenElementsRule(CivilModel civilModel, LinearEntity2d backReference, DeltaZEntry backOffset, LinearEntity2d aheadReference, DeltaZEntry aheadOffset, PointEntry backSnapPoint, PointEntry aheadSnapPoint, VerticalCurveParameterEntry vcParameter, OptionEntry<CrestSagSelection> crestSagSelection, OptionEntry<VerticalCurveTypeSelection> verticalCurveTypeSelection, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption, BaseProfileEntityFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory) :
            base(civilModel, backReference, backOffset, new TransitionDefinition(), aheadReference, aheadOffset, new TransitionDefinition(), truncateOption, constrainedPointEntity2dFactory)
        {
            if (backSnapPoint != null)
                SetBackComponentSnapPoint(backSnapPoint);
            if (aheadSnapPoint != null)
                SetAheadComponentSnapPoint(aheadSnapPoint);
            AddEntry((uint) EntryTag.LengthOrRadiusOrKValueOrThruPoint, (VerticalCurveParameterEntry) vcParameter.ShallowCopy());
            m_crestSagSelection = crestSagSelection;
            m_verticalCurveTypeSelection = verticalCurveTypeSelection;
            CreateGeometry(factory, false);
        }
            
        /// <summary>
        /// Radius overload. Only ConstructCircular reads Radius; the parabola branch of
        /// ConstructTarget tests Length, VCParameter and ThruPoint instead.
        /// </summary>
        public ProfileCurveBetweenElementsRule(CivilModel civilModel, LinearEntity2d backReference, DeltaZEntry backOffset, LinearEntity2d aheadReference, DeltaZEntry aheadOffset, PointEntry backSnapPoint, PointEntry aheadSnapPoint, RadiusEntry radius, OptionEntry<CrestSagSelection> crestSagSelection, OptionEntry<VerticalCurveTypeSelection> verticalCurveTypeSelection, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption, BaseProfileEntityFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory) :
            base(civilModel, backReference, backOffset, new TransitionDefinition(), aheadReference, aheadOffset, new TransitionDefinition(), truncateOption, constrainedPointEntity2dFactory)
        {
            if (backSnapPoint != null)
                SetBackComponentSnapPoint(backSnapPoint);
            if (aheadSnapPoint != null)
                SetAheadComponentSnapPoint(aheadSnapPoint);
            AddEntry((uint) EntryTag.LengthOrRadiusOrKValueOrThruPoint, (RadiusEntry) radius.ShallowCopy());
            m_crestSagSelection = crestSagSelection;
            m_verticalCurveTypeSelection = verticalCurveTypeSelection;
            CreateGeometry(factory, false);
        }

        /// <summary>
        /// Through-point overload: the solvers fit the curve through this point and then rewrite
        /// the crest/sag option from the solution they find.
        /// </summary>
        public ProfileCurveBetweenElementsRule(CivilModel civilModel, LinearEntity2d backReference, DeltaZEntry backOffset, LinearEntity2d aheadReference, DeltaZEntry aheadOffset, PointEntry backSnapPoint, PointEntry aheadSnapPoint, PointEntry thruPoint, OptionEntry<CrestSagSelection> crestSagSelection, OptionEntry<VerticalCurveTypeSelection> verticalCurveTypeSelection, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption, BaseProfileEntityFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory) :
            base(civilModel, backReference, backOffset, new TransitionDefinition(), aheadReference, aheadOffset, new TransitionDefinition(), truncateOption, constrainedPointEntity2dFactory)
        {
            if (backSnapPoint != null)
                SetBackComponentSnapPoint(backSnapPoint);
            if (aheadSnapPoint != null)
                SetAheadComponentSnapPoint(aheadSnapPoint);
            AddEntry((uint) EntryTag.LengthOrRadiusOrKValueOrThruPoint, thruPoint.ShallowCopy());
            m_crestSagSelection = crestSagSelection;
            m_verticalCurveTypeSelection = verticalCurveTypeSelection;
            CreateGeometry(factory, false);
        }
        
        /// <summary>
        /// Asymmetric overload. The two lengths get their own tags, and this constructor adds
        /// nothing under the shared tag, so Length, Radius, VCParameter and ThruPoint read null.
        /// </summary>
        public ProfileCurveBetweenElementsRule(CivilModel civilModel, LinearEntity2d backReference, DeltaZEntry backOffset, LinearEntity2d aheadReference, DeltaZEntry aheadOffset, PointEntry backSnapPoint, PointEntry aheadSnapPoint, DistanceEntry length1, DistanceEntry length2, OptionEntry<CrestSagSelection> crestSagSelection, OptionEntry<VerticalCurveTypeSelection> verticalCurveTypeSelection, OptionEntry<TransitionExtendOrTrimElementOption> truncateOption, BaseProfileEntityFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory) :
            base(civilModel, backReference, backOffset, new TransitionDefinition(), aheadReference, aheadOffset, new TransitionDefinition(), truncateOption, constrainedPointEntity2dFactory)
        {
            if (backSnapPoint != null)
                SetBackComponentSnapPoint(backSnapPoint);
            if (aheadSnapPoint != null)
                SetAheadComponentSnapPoint(aheadSnapPoint);
            AddEntry((uint) EntryTag.TwoLengths1, (DistanceEntry) length1.ShallowCopy());
            AddEntry((uint) EntryTag.TwoLengths2, (DistanceEntry) length2.ShallowCopy());
            m_crestSagSelection = crestSagSelection;
            m_verticalCurveTypeSelection = verticalCurveTypeSelection;
            CreateGeometry(factory, false);
        }

        public DistanceEntry Length
        {
            get
            {
                var entry = GetEntry((uint) EntryTag.LengthOrRadiusOrKValueOrThruPoint);
                // The shared slot can hold a K-value or radius entry. Screening those out here
                // keeps the branches in ConstructCircular and ConstructTarget, which test Length
                // first, from treating such an entry as a length.
                if (((entry as VerticalCurveParameterEntry) != null) || ((entry as RadiusEntry) != null))
                    return null; // Entry does not match type parameter.

                return entry as DistanceEntry;
            }
        }

        public VerticalCurveParameterEntry VCParameter
        {
            get { return GetEntry((uint) EntryTag.LengthOrRadiusOrKValueOrThruPoint) as VerticalCurveParameterEntry; }
        }

        public PointEntry ThruPoint
        {
            get { return GetEntry((uint) EntryTag.LengthOrRadiusOrKValueOrThruPoint) as PointEntry; }
        }

        public RadiusEntry Radius
        {
            get { return GetEntry((uint) EntryTag.LengthOrRadiusOrKValueOrThruPoint) as RadiusEntry; }
        }

        public OptionEntry<CrestSagSelection> CrestSagSelectionOption
        {
            get { return m_crestSagSelection; }
            set { m_crestSagSelection = value; }
        }

        public OptionEntry<VerticalCurveTypeSelection> VerticalCurveTypeSelectionOption
        {
            get { return m_verticalCurveTypeSelection; }
            set { m_verticalCurveTypeSelection = value; }
        }

        public DistanceEntry Length1
        {
            get
            {
                var entry = GetEntry((uint) EntryTag.TwoLengths1);
                // Only a VC parameter entry is screened out here; any other entry under this tag
                // is returned if it casts to DistanceEntry.
                if (entry as VerticalCurveParameterEntry != null)
                    return null; // Entry does not match type parameter.

                return entry as DistanceEntry;
            }
        }

        public DistanceEntry Length2
        {
            get
            {
                var entry = GetEntry((uint) EntryTag.TwoLengths2);
                if (entry as VerticalCurveParameterEntry != null)
                    return null; // Entry does not match type parameter.

                return entry as DistanceEntry;
            }
        }

        public override bool IsReversed
        {
            get
            {
                // ConstructTarget decides which solved end becomes the ahead point, so this
                // reports true when that assignment put the ahead point at a smaller X than the
                // back point.
                return AheadElementConstrainedPoint.Coordinates.X < BackElementConstrainedPoint.Coordinates.X;
            }
        }

  
        /// <summary>
        /// ProjectedLength of the first parabola of an asymmetric solution, or 0 when the target is
        /// invalid or not such a complex. The 0.0f literal widens to exactly 0.0.
        /// </summary>
        public double GetLength1()
        {
            var curve = GetAsymmetricCurve1();
            double dVal = 0.0f;
            if (null != curve)
            {
                 dVal = curve.ProjectedLength;
            }
            return dVal;
        }
        /// <summary>
        /// Same for the second parabola, which GetAsymmetricCurve2 returns only when the complex
        /// passes its Length check.
        /// </summary>
        public double GetLength2()
        {
            var curve = GetAsymmetricCurve2();
            double dVal = 0.0f;
            if (null != curve)
            {
                dVal = curve.ProjectedLength;
            }
            return dVal;
        }

        /// <summary>
        /// DeltaX of a single solved parabola or arc. An asymmetric complex, an invalid target or
        /// any other element type gives 0.
        /// </summary>
        public double GetLength()
        {
            var pCurve = GetCurveGeometry() as ProfileParabola;
            var cCurve = GetCurveGeometry() as ProfileCircularArc;
            double dVal = 0.0f;
            if (null != pCurve)
            {
                dVal = pCurve.DeltaX;
            }
            else if (null != cCurve)
            {
                dVal = cCurve.DeltaX;
            }
            return dVal;
        }

        /// <summary>
        /// Reports a parabola's value derived from its coefficient, or an arc's signed radius;
        /// other geometry and invalid targets give 0.
        /// </summary>
        public double GetVCP()
        {
            var pCurve = GetCurveGeometry() as ProfileParabola;
            var cCurve = GetCurveGeometry() as ProfileCircularArc;
            double dVal = 0.0f;
            if (null !=pCurve)
            {
                // Example: a Coefficient of 0.0005 gives 1 / 0.001 = 1000, and a negative
                // coefficient gives a negative result.
                dVal = 1 / (2 * pCurve.Coefficient);
            }
            else if (null != cCurve)
            {
                dVal = cCurve.Radius;
            }
            return dVal;
           
        }

        /// <summary>
        /// Signed radius of a solved arc, or 0 otherwise. SelectCandidateCircularArc and
        /// DetermineCrestSagOption read this sign as crest when positive and sag when negative.
        /// </summary>
        public double GetRadius()
        {
            var cCurve = GetCurveGeometry() as ProfileCircularArc;
            double dVal = 0.0f;
            if (null != cCurve)
            {
                dVal = cCurve.Radius;
            }
            return dVal;
        }

        /// <summary>
        /// Single-element result of the last solve. It is null unless the target entity is Valid,
        /// and null for a LinearComplex, so asymmetric results are reached only through
        /// GetAsymmetricCurve1 and GetAsymmetricCurve2.
        /// </summary>
        public ProfileElement GetCurveGeometry()
        {
            if (State.Valid != TargetProfileEntity.State) 
                 return null;
            var curveBase = TargetProfileEntity.BaseGeometry;
            if (curveBase is LinearComplex) 
                 return null;
            return curveBase as ProfileElement;
        }
        /// <summary>
        /// Returns the first sub-element only when it is a ProfileParabola. Indexing [0] requires
        /// the complex to have at least one sub-element.
        /// </summary>
        public ProfileParabola GetAsymmetricCurve1()
        {
            if (State.Valid != TargetProfileEntity.State) return null;
            var profileComplex = TargetProfileEntity.BaseGeometry as LinearComplex;
            if (null == profileComplex) return null;
            var subLinearElements = profileComplex.GetSubLinearElements();
            if (!(subLinearElements[0] is ProfileParabola)) 
                return null;

            return subLinearElements[0] as ProfileParabola;
        }
        public ProfileParabola GetAsymmetricCurve2()
        {
            if (State.Valid != TargetProfileEntity.State) return null;
            var profileComplex = TargetProfileEntity.BaseGeometry as LinearComplex;
            
            if (null == profileComplex) 
                return null;
            // The second sub-element is read only when the complex's Length is greater than 2;
            // otherwise null is returned even for a valid complex.
            if(profileComplex.Length>2)
            {  
                var subLinearElements = profileComplex.GetSubLinearElements();
                if (!(subLinearElements[1] is ProfileParabola))
                    return null;

                return subLinearElements[1] as ProfileParabola;
            }
            return null;
        }

        /// <summary>
        /// The shared tag holds one entry, so this replaces whatever kind was there (length, radius
        /// or K-value) with a copy of the point. Passing the entry already stored changes nothing,
        /// and an empty slot gets a plain add.
        /// </summary>
        public void SetThruPoint(PointEntry thruPoint)
        {
            var entry = GetEntry((uint) EntryTag.LengthOrRadiusOrKValueOrThruPoint);
            if (null == entry)
            {
                AddEntry((uint) EntryTag.LengthOrRadiusOrKValueOrThruPoint, thruPoint.ShallowCopy());
            }
            else if (entry != thruPoint)
            {
                var entryClone = thruPoint.ShallowCopy();
                ReplaceEntry((uint) EntryTag.LengthOrRadiusOrKValueOrThruPoint, entry, entryClone);
            }
        }

        /// <summary>
        /// Same add-or-replace on the shared tag for a K-value; afterwards Length, Radius and
        /// ThruPoint no longer see the previous entry.
        /// </summary>
        public void SetVCParameter(VerticalCurveParameterEntry vcParamater)
        {
            var entry = GetEntry((uint) EntryTag.LengthOrRadiusOrKValueOrThruPoint);
            if (null == entry)
            {
                AddEntry((uint) EntryTag.LengthOrRadiusOrKValueOrThruPoint, (VerticalCurveParameterEntry) vcParamater.ShallowCopy());
            }
            else if (entry != vcParamater)
            {
                var entryClone = (VerticalCurveParameterEntry) vcParamater.ShallowCopy();
                ReplaceEntry((uint) EntryTag.LengthOrRadiusOrKValueOrThruPoint, entry, entryClone);
            }
        }

        /// <summary>
        /// Add-or-replace on the shared tag for a radius, which displaces any length, K-value or
        /// through point stored there.
        /// </summary>
        public void SetRadius(RadiusEntry radius)
        {
            var entry = GetEntry((uint) EntryTag.LengthOrRadiusOrKValueOrThruPoint);
            if (null == entry)
            {
                AddEntry((uint) EntryTag.LengthOrRadiusOrKValueOrThruPoint, (RadiusEntry) radius.ShallowCopy());
            }
            else if (entry != radius)
            {
                var entryClone = (RadiusEntry) radius.ShallowCopy();
                ReplaceEntry((uint) EntryTag.LengthOrRadiusOrKValueOrThruPoint, entry, entryClone);
            }
        }

        /// <summary>
        /// Add-or-replace on the shared tag for a single length used by the symmetric parabola and
        /// circular solvers.
        /// </summary>
        public void SetLength(DistanceEntry length)
        {
            var entry = GetEntry((uint) EntryTag.LengthOrRadiusOrKValueOrThruPoint);
            if (null == entry)
            {
                AddEntry((uint) EntryTag.LengthOrRadiusOrKValueOrThruPoint, length.ShallowCopy());
            }
            else if (entry != length)
            {
                var entryClone = (DistanceEntry) length.ShallowCopy();
                ReplaceEntry((uint) EntryTag.LengthOrRadiusOrKValueOrThruPoint, entry, entryClone);
            }
        }

        /// <summary>
        /// Acts on the first asymmetric tag only. Both the comparison and the entry handed to
        /// ReplaceEntry come from the Length1 property, which screens out VC parameter entries.
        /// </summary>
        public void SetLength1(DistanceEntry length1)
        {
            if (GetEntry((uint) EntryTag.TwoLengths1) == null)
                AddEntry((uint) EntryTag.TwoLengths1, length1.ShallowCopy());
            else if (Length1 != length1)
            {
                var entryClone = (DistanceEntry) length1.ShallowCopy();
                ReplaceEntry((uint) EntryTag.TwoLengths1, Length1, entryClone);
            }
        }

        /// <summary>
        /// Mirror of SetLength1 for the second asymmetric tag, read back through Length2.
        /// </summary>
        public void SetLength2(DistanceEntry length2)
        {
            if (GetEntry((uint) EntryTag.TwoLengths2) == null)
                AddEntry((uint) EntryTag.TwoLengths2, length2.ShallowCopy());
            else if (Length2 != length2)
            {
                var entryClone = (DistanceEntry) length2.ShallowCopy();
                ReplaceEntry((uint) EntryTag.TwoLengths2, Length2, entryClone);
            }
        }

        /// <summary>
        /// Stores the caller's option object itself. The solvers may later write a new Value into
        /// it, and that write reaches the caller too.
        /// </summary>
        public void SetCrestSagOption(OptionEntry<CrestSagSelection> crestSagOption)
        {
            m_crestSagSelection = crestSagOption;
        }

        public void SetVerticalCurveTypeOption(OptionEntry<VerticalCurveTypeSelection> verticalCurveTypeOption)
        {
            m_verticalCurveTypeSelection = verticalCurveTypeOption;
        }

        /// <summary>
        /// Builds candidate arcs from whichever defining entry is present and picks one. A through
        /// point is handled first and returns directly: it uses the two-argument selector and then
        /// rewrites the shared crest/sag option to match the arc found. Otherwise a length yields
        /// at most one arc per requested type, and a radius or K-value asks for every tangent arc
        /// at that radius. The four-argument selector then keeps the arc whose sign and position
        /// fit finalType.
        /// </summary>
        private ProfileElement ConstructCircular(CrestSagSelection finalType, ProfileElement baseElement1, ProfileElement baseElement2)
        {
            // There are multiple solutions, and the user picked one that belongs to a specific Crest/Sag option.
            // Try to find solution originally intended by the user.
            ProfileCircularArc[] profileArc = null;
            ProfileCircularArc retVal = null;
            DPoint3d? vpi = null;
            bool hasAlternativeSolution = false;

            // When both neighbours are lines, vpi is the intersection of their extensions, taken
            // from the first intersection record, so the lines must intersect. The selectors then
            // use it to match or rank arcs by their own VPI.
            if (baseElement1 is ProfileLine && baseElement2 is ProfileLine)      
            {
                vpi = baseElement1.ExtendElement().Intersect(baseElement2.ExtendElement())[0].PointOn1.Coordinates;
                hasAlternativeSolution = false;
            }

            if (ThruPoint != null)
            {
                // The user picked to use a thru point constraint. Use the supplied thru point to find the solution.
                DPoint3d thruP = ThruPoint.Value;
                // Solves for arcs tangent to both elements and passing through the point. With vpi
                // set, the two-argument selector drops any arc whose VPI lies 0.001 or more away.
                profileArc = ProfileCircularArcConstructor.CreateTangentCircularArcTwoElementsByPoint(baseElement1, baseElement2, thruP);
                if (profileArc.Length >= 1)
                {
                    retVal = SelectCircularArc(profileArc, vpi);
                    // A found arc also fixes the option: DetermineCrestSagOption ranks it among
                    // the same-sign arcs of its radius and writes Crest/Sag or Crest2/Sag2 into
                    // the shared option. With no match, null is returned and the option keeps its
                    // value.
                    if (retVal != null)
                        CrestSagSelectionOption.Value = DetermineCrestSagOption(baseElement1, baseElement2, retVal);
                }
                return retVal;
            }

            if (hasAlternativeSolution)
            {
                if (finalType == CrestSagSelection.Crest || finalType == CrestSagSelection.Sag)
                {
                    if (null != AheadElementConstrainedPoint && null != BackElementConstrainedPoint)
                    {
                        var linebackConstrained = Line.Create7(BackElementConstrainedPoint.Coordinates, new DPoint3d(Math.Cos(BackElementConstrainedPoint.TangentDirection), Math.Sin(BackElementConstrainedPoint.TangentDirection)));

                        var lineaheadConstrained = Line.Create7(AheadElementConstrainedPoint.Coordinates, new DPoint3d(Math.Cos(AheadElementConstrainedPoint.TangentDirection), Math.Sin(AheadElementConstrainedPoint.TangentDirection)));


                        vpi = linebackConstrained.Intersect(lineaheadConstrained)[0].PointOn1.Coordinates;
                    }
                }
            }

            if (Length != null)
            {
                // The user picked to use a length constraint. Use the supplied length to find the solution.
                var circularArcs = new List<ProfileCircularArc>();

                ProfileCircularArc circularArc = null;

                if (finalType == CrestSagSelection.Crest || finalType == CrestSagSelection.Sag)
                {
                    // Crest asks for a left bulge and Sag for a right one, with the elements in
                    // back-then-ahead order. Crest2 and Sag2 below request the same bulges with
                    // the elements swapped, which is how the second solution is reached.
                    circularArc = ProfileCircularArcConstructor.CreateTangentCircularArcTwoElementsByLength(baseElement1, baseElement2, Length.Value,
                            finalType == CrestSagSelection.Crest ? BulgeOrientation.Left : BulgeOrientation.Right);

                    if (circularArc != null)
                        circularArcs.Add(circularArc);

                    if (hasAlternativeSolution)
                    {
                        circularArc = ProfileCircularArcConstructor.CreateTangentCircularArcTwoElementsByLength(baseElement2, baseElement1, Length.Value,
                            finalType == CrestSagSelection.Crest ? BulgeOrientation.Left : BulgeOrientation.Right);

                        if (circularArc != null)
                            circularArcs.Add(circularArc);
                    }
                }
                else if (finalType == CrestSagSelection.Crest2 || finalType == CrestSagSelection.Sag2)
                {
                    circularArc = ProfileCircularArcConstructor.CreateTangentCircularArcTwoElementsByLength(baseElement2, baseElement1, Length.Value,
                            finalType == CrestSagSelection.Crest2 ? BulgeOrientation.Left : BulgeOrientation.Right);

                    if (circularArc != null)
                        circularArcs.Add(circularArc);
                }
                profileArc = circularArcs.ToArray();
            }
            else if (Radius != null || VCParameter != null)
            {
                // The user used a radius or K-value constraint. Use that to find the solution.
                double r = (Radius == null) ? VCParameter.Value : Radius.Value;
                // The radius entry is read when present; otherwise the K-value is passed unchanged
                // as the arc radius, with no crest/sag sign applied.
                profileArc = ProfileCircularArcConstructor.CreateTangentCircularArcTwoElementsByRadius(baseElement1, baseElement2, r);
            }

            // profileArc stays null when no length, radius or K-value entry is present, so no
            // solution is selected in that case.
            if (profileArc != null && profileArc.Length >= 1)
                // Select the solution intended by the user.
                retVal = SelectCircularArc(profileArc, vpi, hasAlternativeSolution, finalType);
            return retVal;
        }
        /// <summary>
        /// Needs both asymmetric lengths and two lines; otherwise returns null. The constructor
        /// returns two candidate pairs, and the sign of Item1's first KValue picks between them. If
        /// it is negative, Item1 serves Crest/Crest2 and Item2 serves Sag/Sag2; if positive, the
        /// roles swap. Example: KValue -30 with Sag selects Item2 when present. A KValue of exactly
        /// 0 matches no branch and gives null, as do PIBase and ReversePIBase.
        /// </summary>
        internal ProfileElement ConstructAsymmetrical(CrestSagSelection finalType, ProfileElement baseElement1, ProfileElement baseElement2)
        {
            ProfileElement returnValue = null; // Assume failure.
            if (Length1 != null && Length2 != null && baseElement1 is ProfileLine && baseElement2 is ProfileLine)
            {
                var component1 = baseElement1 as ProfileLine;
                var component2 = baseElement2 as ProfileLine;
                var parabolas = ProfileParabolaConstructor.CreateAsymmetrical(component1, component2, Length1.Value, Length2.Value);
                if (parabolas != null)
                {
                    if (parabolas.Item1.Item1.KValue < 0.0)
                    {
                        if (finalType == CrestSagSelection.Crest || finalType == CrestSagSelection.Crest2)
                        {
                            returnValue = new ProfileComplex(parabolas.Item1.Item1, parabolas.Item1.Item2);
                        }
                    }
                    if (parabolas.Item1.Item1.KValue < 0.0)
                    {
                        if (finalType == CrestSagSelection.Sag || finalType == CrestSagSelection.Sag2)
                        {
                            if (parabolas.Item2 != null)
                            {
                                returnValue = new ProfileComplex(parabolas.Item2.Item1, parabolas.Item2.Item2);
                            }
                        }
                    }
                    if (parabolas.Item1.Item1.KValue > 0.0)
                    {
                        if (finalType == CrestSagSelection.Sag || finalType == CrestSagSelection.Sag2)
                        {
                            returnValue = new ProfileComplex(parabolas.Item1.Item1, parabolas.Item1.Item2);
                        }
                    }
                    if (parabolas.Item1.Item1.KValue > 0.0)
                    {
                        if (finalType == CrestSagSelection.Crest || finalType == CrestSagSelection.Crest2)
                        {
                            if (parabolas.Item2 != null)
                            {
                                returnValue = new ProfileComplex(parabolas.Item2.Item1, parabolas.Item2.Item2);
                            }
                        }
                    }
                }
            }
            return returnValue;
        }


        /// <summary>
        /// Lines always pass. Any other element passes only when the point projects onto the
        /// element itself rather than onto its extension, which rejects an arc touching a curved
        /// neighbour beyond its ends.
        /// </summary>
        private bool CheckExtendOK(ProfileElement element, DPoint3d point)
        {
            if(element is ProfileLine)
            {
                return true;
            }
            var extpoint = element.ProjectPointOnPerpendicular(point);

            return !extpoint.IsOnExtension;
        }
        /// <summary>
        /// Lazily yields the arcs that fit finalType. A lone arc gets only the sign test: positive
        /// radius for Crest/Crest2, negative for Sag/Sag2. With several arcs, each must touch the
        /// back and ahead extensions at its two ends in either order, both tangent points must pass
        /// CheckExtendOK, and the sweep must be under π in absolute value.
        /// </summary>
        private IEnumerable<ProfileCircularArc> SelectCandidateCircularArc(ProfileCircularArc[] profileArc, CrestSagSelection finalType)
        {
            if (profileArc.Length == 1)
            {
                if ((profileArc[0].Radius > 0 && (finalType == CrestSagSelection.Crest || finalType == CrestSagSelection.Crest2)) ||
                   (profileArc[0].Radius < 0 && (finalType == CrestSagSelection.Sag || finalType == CrestSagSelection.Sag2)))
                    yield return profileArc[0];
                yield break;
            }
            // Yields nothing unless both neighbours are ProfileElements, since the touch tests
            // need both extensions.
            var linebackExtended = BackProfileElement as ProfileElement;
            var lineaheadExtended = AheadProfileElement as ProfileElement;
            if (linebackExtended == null || lineaheadExtended == null)
            {
                yield break;
            }
            linebackExtended = linebackExtended.ExtendElement() as ProfileElement;
            lineaheadExtended = lineaheadExtended.ExtendElement() as ProfileElement;

            var point1 = DPoint3d.Zero;
            var point2 = DPoint3d.Zero;
            for (int i = 0; i < profileArc.Length; i++)
            {
                 
                // An end counts as touching when its perpendicular offset from the extended
                // element is below 1.0 in absolute value. The first test takes start on back and
                // end on ahead, the second the reverse orientation, and an arc matching neither is
                // skipped. point1 and point2 are always the back and ahead tangent points.
                if(Math.Abs(linebackExtended.ProjectPointOnPerpendicular(profileArc[i].StartPoint.Coordinates).OffsetOnExtension)<1.0 && Math.Abs(lineaheadExtended.ProjectPointOnPerpendicular(profileArc[i].EndPoint.Coordinates).OffsetOnExtension)<1.0)
                {
                    point1 = profileArc[i].StartPoint.Coordinates;
                    point2 = profileArc[i].EndPoint.Coordinates;
                }
                else if(Math.Abs(lineaheadExtended.ProjectPointOnPerpendicular(profileArc[i].StartPoint.Coordinates).OffsetOnExtension) < 1.0 && Math.Abs(linebackExtended.ProjectPointOnPerpendicular(profileArc[i].EndPoint.Coordinates).OffsetOnExtension) < 1.0)
                {
                    point1 = profileArc[i].EndPoint.Coordinates;
                    point2 = profileArc[i].StartPoint.Coordinates;
                }
                else
                {
                    continue;
                }
                
                if (CheckExtendOK(linebackExtended, point1) && CheckExtendOK(lineaheadExtended, point2))
                {
                    // Example: a Crest request accepts an arc of radius 400 sweeping 0.1 rad, but
                    // rejects one of radius -400 and one whose sweep exceeds π.
                    if ((profileArc[i].Radius > 0 && (finalType == CrestSagSelection.Crest || finalType == CrestSagSelection.Crest2) && Math.Abs(profileArc[i].SweepAngle)<Math.PI) ||
                       (profileArc[i].Radius<0 && (finalType == CrestSagSelection.Sag || finalType == CrestSagSelection.Sag2) && Math.Abs(profileArc[i].SweepAngle) < Math.PI))
                        yield return profileArc[i];
                }
            }
        }

        /// <summary>
        /// Chooses one arc among the candidates from SelectCandidateCircularArc and returns null
        /// when none qualifies.
        /// </summary>
        private ProfileCircularArc SelectCircularArc(ProfileCircularArc[] profileArc, DPoint3d? vpi, bool hasAlternativeSolution, CrestSagSelection finalType)
        {
            ProfileCircularArc retVal = null;
            // With an alternative solution and a vpi, the candidate whose VPI is nearest in XY
            // wins; closest starts at MaxValue, so any candidate beats it.
            if (hasAlternativeSolution && vpi.HasValue)
            {
                // Select the arc with the same type (CrestCurve or SagCurve) and closest to the intersection of the back/ahead line extensions.
                var closest = double.MaxValue;
                foreach (var element in SelectCandidateCircularArc(profileArc, finalType))
                {
                    double distance = element.VPIPoint.DistanceXY(vpi.Value);
                    if (distance < closest)
                    {
                        retVal = element;
                        closest = distance;
                    }
                }
            }
            else
            {
                // Otherwise a candidate qualifies when no vpi is given or its VPI is near-equal to
                // vpi. Crest and Sag stop at the first qualifying candidate, while Crest2 and Sag2
                // keep scanning, so the last one wins. With A and B both qualifying, Sag returns A
                // and Sag2 returns B.
                foreach (var element in SelectCandidateCircularArc(profileArc, finalType))
                {
                    if (!vpi.HasValue || ComparisonHelpers.PointsNearEqual(element.VPIPoint, vpi.Value))
                    {
                        retVal = element;
                        if (finalType == CrestSagSelection.Sag || finalType == CrestSagSelection.Crest)
                            break;  // Stop searching of the vpi has been supplied, and the type is the selected type.
                    }
                }
            }
            return retVal;
        }

        /// <summary>
        /// Used for through-point arcs and makes no sign test. A single arc is returned unchecked.
        /// Among several, it applies the same end-touch test, skips arcs whose VPI is 0.001 or more
        /// from vpi, and returns the last arc that passes CheckExtendOK and has a sweep under π.
        /// </summary>
        private ProfileCircularArc SelectCircularArc(ProfileCircularArc[] profileArc, DPoint3d? vpi)
        {    
           
            if (profileArc.Length == 1)
            {
                return profileArc[0];
            }

            ProfileCircularArc retVal = null;
            var linebackExtended = BackProfileElement as ProfileElement;
            var lineaheadExtended = AheadProfileElement as ProfileElement;
            if (linebackExtended == null || lineaheadExtended == null)
            {
                return null;
            }
            linebackExtended = linebackExtended.ExtendElement() as ProfileElement;
            lineaheadExtended = lineaheadExtended.ExtendElement() as ProfileElement;

            var point1 = DPoint3d.Zero;
            var point2 = DPoint3d.Zero;
            for (int i = 0; i < profileArc.Length; i++)
            {
                if (Math.Abs(linebackExtended.ProjectPointOnPerpendicular(profileArc[i].StartPoint.Coordinates).OffsetOnExtension) < 1.0 && Math.Abs(lineaheadExtended.ProjectPointOnPerpendicular(profileArc[i].EndPoint.Coordinates).OffsetOnExtension) < 1.0)
                {
                    point1 = profileArc[i].StartPoint.Coordinates;
                    point2 = profileArc[i].EndPoint.Coordinates;
                }
                else if (Math.Abs(lineaheadExtended.ProjectPointOnPerpendicular(profileArc[i].StartPoint.Coordinates).OffsetOnExtension) < 1.0 && Math.Abs(linebackExtended.ProjectPointOnPerpendicular(profileArc[i].EndPoint.Coordinates).OffsetOnExtension) < 1.0)
                {
                    point1 = profileArc[i].EndPoint.Coordinates;
                    point2 = profileArc[i].StartPoint.Coordinates;
                }
                else
                {
                    continue;
                }
                var vpi1 = profileArc[i].VPIPoint;
                if (vpi.HasValue)
                {
                    if (vpi.Value.DistanceXY(vpi1) >= 0.001)
                        continue;
                }
                if (CheckExtendOK(linebackExtended, point1) && CheckExtendOK(lineaheadExtended, point2) && Math.Abs(profileArc[i].SweepAngle) < Math.PI)
                {
                    retVal = profileArc[i];
                }
            }
            return retVal;           
        }
        /// <summary>
        /// Returns the stored option object. It first rewrites the Value from the solved arc when
        /// the rule is circular, uses a through point and the target geometry is an arc; otherwise
        /// the stored Value is returned as it is. The write lands in the shared option object, so
        /// every holder sees it.
        /// </summary>
        internal OptionEntry<CrestSagSelection> GetCrestSagOption()
        {
            // No point in figuring out the CrestSag option if there is no valid solution.
            var option = CrestSagSelectionOption;
            if (VerticalCurveTypeSelectionOption.Value == VerticalCurveTypeSelection.Circular &&
                ThruPoint != null && TargetProfileEntity.BaseGeometry is ProfileCircularArc)
            {
                option.Value = DetermineCrestSagOption(
                    BackProfileElement as ProfileElement,
                    AheadProfileElement as ProfileElement,
                    TargetProfileEntity.BaseGeometry as ProfileCircularArc);
            }
            return option;
        }

        /// <summary>
        /// The options are (Crest1, Sag1, Crest2, Sag2). We have have access to the new, successfully solved ProfileCircularArc and can
        /// use it and the back/ahead ProfileElements to determine the final CrestSagSelection option based on the
        /// radius if the ProfileCircularArc.
        /// </summary>
        private ProfileCurveBetweenElementsRule.CrestSagSelection DetermineCrestSagOption(ProfileElement backElement, ProfileElement aheadElement, ProfileCircularArc solution)
        {
            // The sign picks the family: a negative radius is Sag, and zero or positive is Crest.
            var returnValue = solution.Radius < 0.0 ? CrestSagSelection.Sag : CrestSagSelection.Crest;
            // Re-solves every tangent arc at the same absolute radius so the solution's rank among
            // arcs of its own sign can be found.
            var circularArcAtRadius = ProfileCircularArcConstructor.CreateTangentCircularArcTwoElementsByRadius(backElement, aheadElement, Math.Abs(solution.Radius));
            var index = 0;
            // index counts same-sign arcs met before the one whose VPI near-equals the solution's.
            // Example: with radii -R, +R, +R and the match third, -R is skipped, the first +R
            // raises index to 1, and the match breaks the loop, so a crest becomes Crest2. With no
            // match, index ends as the number of same-sign arcs.
            for (int i = 0; i < circularArcAtRadius.Length; i++)
            {
                var circularArc = circularArcAtRadius[i];
                if (solution.Radius * circularArc.Radius < 0.0 )
                    continue; // Not the same arc type (Sag/Crest), so skip to next.

                if (ComparisonHelpers.PointsNearEqual(circularArc.VPIPoint, solution.VPIPoint))
                    break;  // Found match
                ++index;
            }
            if (returnValue == CrestSagSelection.Crest)
                return index == 0 ? CrestSagSelection.Crest : CrestSagSelection.Crest2;
            return index == 0 ? CrestSagSelection.Sag : CrestSagSelection.Sag2;

        }

        /// <summary>
        /// Solves the curve between the back and ahead elements and records its ends in the
        /// constrained points. It resolves finalType, runs the chosen solver, narrows parabola
        /// candidates to one, rejects PI-based results that leave the actual elements, and assigns
        /// the ends. If either neighbour is missing it returns null before touching the constrained
        /// points; any later failure marks both constrained points as errors.
        /// </summary>
        protected override ProfileElement ConstructTarget(bool closedPlanGeometry, double profileSpaceRange)
        {
            var baseElement1 = BackProfileElement as ProfileElement;
            var baseElement2 = AheadProfileElement as ProfileElement;

            if (baseElement1 == null || baseElement2 == null) return null;
            
            ProfileParabola[] profileParabola=null;

            ProfileElement returnValue = null; // Assume failure.

            // finalType equals the stored option except for PIBase and ReversePIBase, which become
            // Crest or Sag here while the stored option keeps its value.
            CrestSagSelection finalType = CrestSagSelectionOption.Value;
                       
            // Use PI as Base derive Crest/Sag option
            if(CrestSagSelectionOption.Value == CrestSagSelection.PIBase)
            {
                // The slopes are read through ProfileLine casts, so both elements must be lines
                // for these options. Back slope 0.03 and ahead slope -0.02 gives Crest here, while
                // ReversePIBase below uses the opposite comparison and gives Sag for the same
                // slopes.
                if ((baseElement2 as ProfileLine).Slope < (baseElement1 as ProfileLine).Slope)
                    finalType = CrestSagSelection.Crest;
                else
                    finalType = CrestSagSelection.Sag;
            }
            else if(CrestSagSelectionOption.Value == CrestSagSelection.ReversePIBase)
            {
                if (( baseElement2 as ProfileLine).Slope > (baseElement1 as ProfileLine).Slope)
                    finalType = CrestSagSelection.Crest;
                else
                    finalType = CrestSagSelection.Sag;
            }
            if (VerticalCurveTypeSelectionOption.Value == VerticalCurveTypeSelection.Asymmetric)
            {
                returnValue = ConstructAsymmetrical(finalType, baseElement1, baseElement2);
            }
            else if(VerticalCurveTypeSelectionOption.Value == VerticalCurveTypeSelection.Circular)
            {
                returnValue = ConstructCircular(finalType, baseElement1, baseElement2);
            }
            // Parabola
            else
            { 
                if (Length != null)
                {
                    if (baseElement1 is ProfileLine && baseElement2 is ProfileLine)
                    { 
                        // Between two lines the length constructor can return more than one
                        // parabola. Then the sign of the first KValue decides: if negative, index
                        // 0 serves Crest/Crest2 and index 1 Sag/Sag2; if positive, the reverse.
                        profileParabola = ProfileParabolaConstructor.CreateTangentParabolaTwoLinesByLength(baseElement1, baseElement2, Length.Value);
                        if (profileParabola.Length > 1)
                        {
                            if (profileParabola[0].KValue < 0.0 && (finalType == CrestSagSelection.Crest || finalType == CrestSagSelection.Crest2))
                            {
                                returnValue = profileParabola[0];
                            }
                            else if (profileParabola[0].KValue < 0.0 && (finalType == CrestSagSelection.Sag || finalType == CrestSagSelection.Sag2))
                            {
                                returnValue = profileParabola[1];
                            }
                            else if (profileParabola[0].KValue > 0.0 && (finalType == CrestSagSelection.Sag || finalType == CrestSagSelection.Sag2))
                            {
                                returnValue = profileParabola[0];
                            }
                            else if (profileParabola[0].KValue > 0.0 && (finalType == CrestSagSelection.Crest || finalType == CrestSagSelection.Crest2))
                            {
                                returnValue = profileParabola[1];
                            }
                            // Emptied after choosing so that the shared one-or-two-candidate block
                            // further down leaves returnValue as chosen. A single result is not
                            // handled here and is taken by that block instead.
                            profileParabola = new ProfileParabola[] { };
                        }
                    }
                    else
                    {
                        // For a non-line neighbour one parabola is built for the option. This
                        // switch reads the stored option rather than finalType, so PIBase and
                        // ReversePIBase reach default and leave the slot null, which yields no
                        // result.
                        profileParabola = new ProfileParabola[1];
                        switch (CrestSagSelectionOption.Value)
                        {
                            case CrestSagSelection.Crest:
                                profileParabola[0] = ProfileParabolaConstructor.CreateTangentParabolaTwoElementsByLength(baseElement1, baseElement2, Length.Value, BulgeOrientation.Left);
                                break;
                            case CrestSagSelection.Sag:
                                profileParabola[0] = ProfileParabolaConstructor.CreateTangentParabolaTwoElementsByLength(baseElement1, baseElement2, Length.Value, BulgeOrientation.Right);
                                break;
                            // Crest2 and Sag2 swap the element order and keep the bulge of Crest
                            // and Sag respectively.
                            case CrestSagSelection.Crest2:
                                profileParabola[0] = ProfileParabolaConstructor.CreateTangentParabolaTwoElementsByLength(baseElement2, baseElement1, Length.Value, BulgeOrientation.Left);
                                break;
                            case CrestSagSelection.Sag2:
                                profileParabola[0] = ProfileParabolaConstructor.CreateTangentParabolaTwoElementsByLength(baseElement2, baseElement1, Length.Value, BulgeOrientation.Right);
                                break;
                            default:
                                break;
                        }
                    }
                }
                else if (VCParameter != null)
                {
                    // The K-value is made negative for crest types and kept positive for sag types
                    // before the radius constructor sees it; for example K 50 with Crest or Crest2
                    // becomes -50.
                    double val = VCParameter.Value;
                    if (CrestSagSelectionOption.Value == CrestSagSelection.PIBase && finalType == CrestSagSelection.Crest)
                        val = -1 * val;
                    else if (finalType == CrestSagSelection.Crest || finalType == CrestSagSelection.Crest2)
                        val = -1 * val;
                    profileParabola = ProfileParabolaConstructor.CreateTangentParabolaTwoElementsByRadius(baseElement1, baseElement2, val);
                }
                else
                {
                    if (ThruPoint != null)
                    {
                        DPoint3d thruP = ThruPoint.Value;
                        // When exactly one non-null parabola results and the option is not PIBase,
                        // the option is overwritten from the coefficient sign (negative gives
                        // Crest, otherwise Sag), and this includes ReversePIBase. finalType keeps
                        // its earlier value, and a single candidate is taken below regardless.
                        profileParabola = ProfileParabolaConstructor.CreateTangentParabolaTwoElementsByPoint(baseElement1, baseElement2, thruP);
                        // Auto select the crest/sag option based on if PI is not base option.
                        if (profileParabola.Length == 1 && profileParabola[0] != null && CrestSagSelectionOption.Value != CrestSagSelection.PIBase)
                        {
                            if (profileParabola[0].Coefficient < 0.0)
                                CrestSagSelectionOption.Value = CrestSagSelection.Crest;
                            else
                                CrestSagSelectionOption.Value = CrestSagSelection.Sag;
                        }
                    }     
                }
             }
            if (profileParabola != null)
            {
                // One candidate is taken whatever finalType is. With two, index 0 serves only
                // Crest (KValue < 0) or Sag (KValue > 0), and index 1 only Crest2 or Sag2 with the
                // same signs. Any other combination, or more than two candidates, leaves
                // returnValue as it was.
                if (profileParabola.Length == 1)
                {
                    returnValue = profileParabola[0];
                }
                else if (profileParabola.Length == 2)
                {
                    if (profileParabola[0] != null && profileParabola[0].KValue < 0.0 && finalType == CrestSagSelection.Crest)
                    {
                        returnValue = profileParabola[0];
                    }
                    else if (profileParabola[0] != null && profileParabola[0].KValue > 0.0 && finalType == CrestSagSelection.Sag)
                    {
                        returnValue = profileParabola[0];
                    }
                    else if (profileParabola[1] != null && profileParabola[1].KValue < 0.0 && finalType == CrestSagSelection.Crest2)
                    {
                        returnValue = profileParabola[1];
                    }
                    else if (profileParabola[1] != null && profileParabola[1].KValue > 0.0 && finalType == CrestSagSelection.Sag2)
                    {
                        returnValue = profileParabola[1];
                    }
                }
            }

            // For PIBase the curve's start must project onto the back element and its end onto the
            // ahead element, without landing on either extension. When the back element has a
            // first interval, the projected start X must also be at or after that interval's start
            // X. Failing any check discards the result.
            if(returnValue!=null && CrestSagSelectionOption.Value == CrestSagSelection.PIBase)
            {
                bool isXValid = true;
                var extendedPoint = baseElement1.ProjectPointOnPerpendicular(returnValue.StartPoint.Coordinates);
                var extendApoint = baseElement2.ProjectPointOnPerpendicular(returnValue.EndPoint.Coordinates);
                ProfileEntity first;
                if ((first = BackElementFirstInterval) != null)
                {
                    isXValid = (extendedPoint.Coordinates.X >= first.BaseGeometry.StartPoint.Coordinates.X);
                }
                if (extendedPoint.IsOnExtension || extendApoint.IsOnExtension || !isXValid)
                {
                    returnValue = null;
                }
                
            }

            // ReversePIBase checks the mirror case: the end against the back element, the start
            // against the ahead element, and the projected X at or before the first interval's end
            // X.
            if(returnValue != null && CrestSagSelectionOption.Value == CrestSagSelection.ReversePIBase)

            {
                bool isXValid = true;

                var extendedPoint = baseElement1.ProjectPointOnPerpendicular(returnValue.EndPoint.Coordinates);
                var extendApoint = baseElement2.ProjectPointOnPerpendicular(returnValue.StartPoint.Coordinates);
                ProfileEntity first;
                if ((first = BackElementFirstInterval) != null)
                {
                    isXValid = (extendedPoint.Coordinates.X <= first.BaseGeometry.EndPoint.Coordinates.X);
                }
                if (extendedPoint.IsOnExtension || extendApoint.IsOnExtension || !isXValid)
                {
                    returnValue = null;
                }
            }
            if (returnValue != null)
            {
                // BackConstrainedPoint and AheadConstrainedPoint need to be in a very specific order now, which
                // may be controlled by the Cross-section geometry and the back-to-ahead/ahead-to-back relationship, 
                // also how the ConstrainedPointes are specified.

                // Determine which end of the new element is closest to the ahead element; that end
                // determines the final ConstrainedPoint order, since the back/ahead relationship may be reversed.
                if (Math.Abs(baseElement2.ProjectPointOnPerpendicular(returnValue.EndPoint.Coordinates).Offset) < Math.Abs(baseElement2.ProjectPointOnPerpendicular(returnValue.StartPoint.Coordinates).Offset))
                {
                    // This end is nearer the ahead element, so it becomes the ahead constrained
                    // point. Its Y is compared with the ahead element's Y at the same X: a gap
                    // beyond the point tolerance cancels a PIBase solution and errors both points,
                    // while other options accept the result.
                    var temp = baseElement2.GetPointAtX(returnValue.EndPoint.Coordinates.X);
                    if (temp != null)
                        if (Math.Abs(temp.Coordinates.Y - returnValue.EndPoint.Coordinates.Y) > Helpers.DefaultPointToPointTolerance)
                        {
                            if (CrestSagSelectionOption.Value == CrestSagSelection.PIBase)
                            {
                                AheadElementConstrainedPoint.SetError();
                                BackElementConstrainedPoint.SetError();
                                return null;
                            }
                        }
                    AheadElementConstrainedPoint.SetCoordinates(returnValue.EndPoint.Coordinates);
                    BackElementConstrainedPoint.SetCoordinates(returnValue.StartPoint.Coordinates);
                }
                else
                {
                    // Mirrored case: the start is nearer the ahead element, so start and end swap
                    // roles, and the same PIBase height check is made at the start.
                    var temp = baseElement2.GetPointAtX(returnValue.StartPoint.Coordinates.X);
                    if (temp != null)
                        if (Math.Abs(temp.Coordinates.Y - returnValue.StartPoint.Coordinates.Y) > Helpers.DefaultPointToPointTolerance)
                        {
                            if (CrestSagSelectionOption.Value == CrestSagSelection.PIBase)
                            {
                                AheadElementConstrainedPoint.SetError();
                                BackElementConstrainedPoint.SetError();
                                return null;
                            }
                        }
                    AheadElementConstrainedPoint.SetCoordinates(returnValue.StartPoint.Coordinates);
                    BackElementConstrainedPoint.SetCoordinates(returnValue.EndPoint.Coordinates);
                }
             }
            else
            {
                // Reached when no solver produced a curve or a PI check discarded it; both
                // constrained points are flagged and null is returned.
                AheadElementConstrainedPoint.SetError();
                BackElementConstrainedPoint.SetError();
            }

            return returnValue;
        }

        /// <summary>
        /// Runs the base checks first, then logs each missing offset. Both offsets come from the
        /// constructors and are handed to the base rule.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            if (AheadOffset == null)
                report.AddLog(true, this, " : Missing AheadOffset.");
            if (BackOffset == null)
                report.AddLog(true, this, " : Missing BackOffset.");
        }
    }
}
