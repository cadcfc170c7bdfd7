/*
 * Keeps four extra lists of corridor elements (secondary alignments, key stations, end condition
 * exceptions and curve widening) on top of the template drops, transitions, point controls and
 * parametric constraints held by BaseCorridorRule. Each Add method builds an element against the
 * corridor's plan space and base horizontal and appends it, and each Remove method only takes it
 * out of its list. GetXml writes a "Corridor" element with mesh and contour attributes, then the
 * child elements. CopySplitMergeCorridor hands every kind of element to a second rule, either cut
 * at a split station or, when merging, copied whole. GetBaseCorridorElements and
 * InternalReferencedEntities feed these lists back to the base class.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Xml;
using System.Collections;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Rules;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.Civil.RoadwayDesigner.TemplateLibrary;
using Bentley.RalmeNo.GeometryModel.LinearGeometryConcepts;
using Bentley.RalmeNo.GeometryModel.ContentManagement;
using Bentley.RalmeNo.Solids;
using Bentley.RalmeNo.TerrainModel.Pipe;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.GeometryModel.ScalableMesh;
using Bentley.RalmeNo.Geometry.ScalableMesh;
using Bentley.RalmeNo.DON;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
  /// <summary>
  /// Sealed, and built either through Create with no model or through the internal constructor that
  /// passes the model, corridor and base reference to BaseCorridorRule.
  /// </summary>
  public sealed class CorridorRule : BaseCorridorRule
    {
        /// <summary>
        /// Untyped ArrayLists that start empty. They can hold any object, but
        /// GetBaseCorridorElements casts each item back to its element type. The internal
        /// properties further down can swap in a different list.
        /// </summary>
        private IList m_secondaryAlignmentList = new ArrayList ();
        private IList m_keyStationList = new ArrayList ();
        private IList m_endConditionExceptionsList = new ArrayList ();
        private IList m_curveWideningList = new ArrayList ();

        //. ctor
        private CorridorRule ()
        {
        }

        //. factory create method
        internal static CorridorRule Create ()
        {
            // Goes through the private parameterless constructor, so nothing is passed to the base
            // constructor. Only the empty lists from the field initializers are set up.
            return new CorridorRule ();
        }

        //. constructor
        internal CorridorRule (CivilModel civilModel, Corridor corridor, LinearEntity baseReference) : base (civilModel, corridor, baseReference)
        {
        }

        //. properties
        public ICollection SecondaryAlignments
        {
            // Returns the live list itself, not a snapshot. An ArrayList enumerator throws
            // InvalidOperationException if the list changes during a foreach, so callers must not
            // add or remove while they iterate.
            get { return SecondaryAlignmentList; }
        }

        //. get all key stations
        public ICollection KeyStations
        {
            // Same live list that AddKeyStation and RemoveKeyStation change.
            get { return KeyStationList; }
        }

        //. get End Condition Exceptions
        public ICollection EndConditionExceptions
        {
            // Live list. GetXml and the split code iterate it directly.
            get {return EndConditionExceptionsList;}
        }

        //. Returns a collection of Curve Widening Objects
        public ICollection CurveWideningObjects
        {
            // Live list. The split code reads CurveWideningList, which is the same object.
            get { return CurveWideningList; }
        }

        //. settings
        public CorridorObjectSettings Settings
        {
            get
            {
                // Starts as null, so the getter returns null when the corridor has no
                // ObjectSettings. Otherwise it returns whatever TryGetApplicationObjectSettings
                // leaves in the out parameter.
                CorridorObjectSettings settings = null;
                if (TargetCorridor.ObjectSettings != null)
                {
                    // Runs on every access, so GetXml copies the result into a local and HasImpact
                    // compares against a fresh read.
                    TargetCorridor.ObjectSettings.TryGetApplicationObjectSettings<CorridorObjectSettings>(out settings);
                }

                return settings;
            }
        }


        //. add one template drop for a template
        public TemplateDrop AddTemplateDrop (DistanceDefinition distanceDefinition, DistanceEntry interval,  Template template, DistanceEntry minStartTransition, DistanceEntry minStopTransition, IObjectTracker objectSpace, string description)
        {
            // Public pass-through to the base implementation. The split code uses it to add copied
            // drops to the new rule.
            return base.AddTemplateDrop (distanceDefinition, interval, template, minStartTransition, minStopTransition, objectSpace, description);
        }
        
        //. add a Secondary Alignment for a corridor rule
        public SecondaryAlignment AddSecondaryAlignment (DistanceDefinition distanceDefinition, LinearEntity2dInPlan selectedElement, OffsetEntry startOffset, OffsetEntry endOffset)
        {
            // The new element is tied to the corridor's plan space and this rule's BaseHorizontal.
            // The SecondaryAlignment constructor creates the rule that holds the reference element
            // and offsets.
            SecondaryAlignment newSecondaryAlignment = new SecondaryAlignment(CivilModel, TargetCorridor.GeometricSpace.GeometricModel.PlanSpace, BaseHorizontal, selectedElement, startOffset, endOffset, distanceDefinition);
            // No duplicate check. Once in the list, the element shows up in
            // GetBaseCorridorElements and in the XML output.
            SecondaryAlignmentList.Add(newSecondaryAlignment);
            return newSecondaryAlignment;
        }

        //. Secondary Alignment remove
        public void RemoveSecondaryAlignment(SecondaryAlignment secondaryAlignment)
        {
            // ArrayList.Remove drops the first matching reference and does nothing if the item is
            // absent. The object is not removed from any object space here.
            SecondaryAlignmentList.Remove(secondaryAlignment);
        }


        //. add End Condition Exceptions
        public EndConditionExceptions AddEndConditionExceptions(DistanceDefinition distanceDefinition, string label, EndConditionExceptionsMode mode)
        {
            // Built against the same plan space and base horizontal as the other elements, with
            // the label and mode given by the caller.
            EndConditionExceptions newException = new EndConditionExceptions(CivilModel, TargetCorridor.GeometricSpace.GeometricModel.PlanSpace, BaseHorizontal, distanceDefinition, label, mode);
            EndConditionExceptionsList.Add(newException);
            return newException;
        }

        //. Remove End Condition Exceptions
        public void RemoveEndConditionExceptions(EndConditionExceptions endConditionExceptions)
        {
            EndConditionExceptionsList.Remove(endConditionExceptions);
        }

        //. AddKeyStation
        public KeyStation AddKeyStation(DistanceAlongEntry distanceAlongEntry)
        {
            // BaseHorizontal2d is cast with "as", so a horizontal that is not a
            // LinearEntity2dInPlan reaches the KeyStation constructor as null.
            KeyStation newKeyStation = new KeyStation(CivilModel, BaseHorizontal2d as LinearEntity2dInPlan, distanceAlongEntry);
            KeyStationList.Add(newKeyStation);
            return newKeyStation;
        }

        //.RemoveKeyStation
        public void RemoveKeyStation(KeyStation keyStation)
        {
            // Writes through the field, not the KeyStationList property. Both point to the same
            // list unless the setter has swapped it.
            m_keyStationList.Remove(keyStation);
        }

        //. Add Curve Widening Definition
        public CurveWidening AddCurveWidening(DistanceDefinition distanceDefinition)
        {
            // Only the range is given here. Description, priority and the other widening values
            // are set afterwards by the caller, as the split code does.
            CurveWidening curveWidening = new CurveWidening(CivilModel, TargetCorridor.GeometricSpace.GeometricModel.PlanSpace, BaseHorizontal, distanceDefinition);
            CurveWideningList.Add(curveWidening);
            return curveWidening;
        }

        //. Remove Curve Widening
        public void RemoveCurveWidening(CurveWidening curveWidening)
        {
            // Removes the first matching reference from the list, if there is one.
            CurveWideningList.Remove(curveWidening);
        }

        //. create IRD XML format for a corridor
        public override string GetXml(IObjectTracker objectSpace)
        {
            // A fresh document is passed as both document and parent, so the "Corridor" element
            // becomes its root. When BaseHorizontal is null nothing is appended and OuterXml is an
            // empty string.
            XmlDocument irdDocument = new XmlDocument();

            // set members into the document
            GetXml(objectSpace, irdDocument, irdDocument);

            return irdDocument.OuterXml;
        }

        //. write the corridor element into the given parent node
        internal void GetXml (IObjectTracker objectSpace, XmlDocument irdDocument, XmlNode parentNode)
        {
            // Without a base horizontal the corridor writes nothing at all, including its child
            // elements.
            if (BaseHorizontal != null)
            {
                XmlElement corridorEle = irdDocument.CreateElement("Corridor");
                // The element is attached before base.GetXml runs, so the base content is written
                // into an element that is already in the tree.
                parentNode.AppendChild(corridorEle);

                base.GetXml(objectSpace, irdDocument, parentNode, corridorEle);

                // Read once so every attribute below uses the same settings object.
                CorridorObjectSettings settings = Settings;

                // topMesh has three outcomes: no settings gives "", settings with a non-empty
                // top-mesh prefix gives that prefix, and anything else gives "default". For
                // example, a prefix "Top_" is written as topMesh="Top_".
                if (settings != null)
                {
                    //handle top mesh
                    if (settings.TopMeshObjectSettings != null && !string.IsNullOrEmpty(settings.TopMeshObjectSettings.NamePrefix))
                        corridorEle.SetAttribute("topMesh", settings.TopMeshObjectSettings.NamePrefix);
                    else
                        corridorEle.SetAttribute("topMesh", "default");
                }
                else
                    corridorEle.SetAttribute("topMesh", "");

                //handle bottom mesh
                if (settings != null && settings.BottomMeshDisplay)
                {
                    // Used only when BottomMeshDisplay is on. With display off, or no settings,
                    // bottomMesh is "". With display on it follows the same prefix-or-"default"
                    // rule as topMesh.
                    if (settings.BottomMeshObjectSettings != null && !string.IsNullOrEmpty(settings.BottomMeshObjectSettings.NamePrefix))
                        corridorEle.SetAttribute("bottomMesh", settings.BottomMeshObjectSettings.NamePrefix);
                    else
                        corridorEle.SetAttribute("bottomMesh", "default");
                }
                else
                    corridorEle.SetAttribute("bottomMesh", "");

                //handle major cut/fill contour
                if (settings != null && settings.MajorContourDisplay)
                {
                    // Invariant culture keeps '.' as the decimal separator. For example, an
                    // interval of 2.5 is written as "2.5" even under a locale that uses commas.
                    corridorEle.SetAttribute("majorContourInterval", settings.MajorContourInterval.ToString(CultureInfo.InvariantCulture));
                    // A missing contour object settings gives empty strings for both the feature
                    // definition and the prefix, while the interval is still written.
                    corridorEle.SetAttribute("majorContourFeatureDefinition", (settings.MajorContourObjectSettings == null) ? "" : settings.MajorContourObjectSettings.Name);
                    corridorEle.SetAttribute("majorContourNamePrefix", (settings.MajorContourObjectSettings == null) ? "" : settings.MajorContourObjectSettings.NamePrefix);
                }
                else
                {
                    // When the contour is off or there are no settings, the three attributes are
                    // still written with fixed placeholder values, so the attribute set is the
                    // same in every case.
                    corridorEle.SetAttribute("majorContourInterval", "0.0");
                    corridorEle.SetAttribute("majorContourFeatureDefinition", "");
                    corridorEle.SetAttribute("majorContourNamePrefix", "");
                }

                //handle minor cut/fill contour
                if (settings != null && settings.MinorContourDisplay)
                {
                    // Same pattern as the major contour, driven by MinorContourDisplay and the
                    // minor settings.
                    corridorEle.SetAttribute("minorContourInterval", settings.MinorContourInterval.ToString(CultureInfo.InvariantCulture));
                    corridorEle.SetAttribute("minorContourFeatureDefinition", (settings.MinorContourObjectSettings == null) ? "" : settings.MinorContourObjectSettings.Name);
                    corridorEle.SetAttribute("minorContourNamePrefix", (settings.MinorContourObjectSettings == null) ? "" : settings.MinorContourObjectSettings.NamePrefix);
                }
                else
                {
                    // Placeholder values, as for the disabled major contour.
                    corridorEle.SetAttribute("minorContourInterval", "0.0");
                    corridorEle.SetAttribute("minorContourFeatureDefinition", "");
                    corridorEle.SetAttribute("minorContourNamePrefix", "");
                }


                // Child order after the base content is end condition exceptions, then key
                // stations, then secondary alignments. Curve widening is not written here.
                foreach (EndConditionExceptions endConditionExceptions in EndConditionExceptions)
                    endConditionExceptions.GetXml(objectSpace, irdDocument, corridorEle);

                // KeyStation.GetXml takes no object space, unlike the other two calls.
                foreach (KeyStation keyStation in KeyStations)
                    keyStation.GetXml(irdDocument, corridorEle);

                // Each alignment decides for itself whether it writes anything. See its
                // geometry-length check.
                foreach (SecondaryAlignment secondaryAlignment in SecondaryAlignments)
                    secondaryAlignment.GetXml(objectSpace, irdDocument, corridorEle);
            }
        }

        #region Split Corridor

            //. Copy and split a Coridor Rule
        public void CopySplitMergeCorridor (CorridorRule newCorridorRule, double splitStation, IObjectTracker objectSpace, CivilModel civilModel, PlanSpace planSpace, bool bMerge, string description)
        {
            // copy all template drops and transitions
            CopySplitMergeTemplateDrops(newCorridorRule, splitStation, objectSpace, bMerge, description);

            // copy all key stations
            CopySplitMergeKeyStations(newCorridorRule, splitStation, bMerge);

            // copy all Secondary Alignments
            CopySplitMergeSecondaryAlignments(newCorridorRule, splitStation, objectSpace, bMerge);

            // copy all End Condition Exceptions
            CopySplitMergeEndConditionExceptions(newCorridorRule, splitStation, objectSpace, bMerge);

            // copy all Point Controls
            CopySplitMergePointControls(newCorridorRule, splitStation, objectSpace, bMerge);

            // copy all Parametric Constraint
            CopySplitMergeParametricConstraints(newCorridorRule, splitStation, objectSpace, bMerge);

            // copy all Curve Widening
            this.CopySplitMergeCurveWidening(newCorridorRule, splitStation, objectSpace, bMerge);

            // copy all Target Alias
            CopyTargetAliases(newCorridorRule, splitStation, objectSpace);

            // copy all reference entities
            CopyReferences(newCorridorRule);

            // copy clipping perimeters and the complex polygon membership information into the newly created rules
            CopyClippingReferences(newCorridorRule, civilModel, objectSpace, planSpace);

        }

        //. copy all template drops
        private void CopySplitMergeTemplateDrops (CorridorRule newCorridorRule, double splitStation, IObjectTracker objectSpace, bool bMerge, string description)
        {
            // In split mode, drops that stop at or before splitStation are left alone. Drops
            // starting at or after it move whole to the new rule. A template drop that straddles
            // the split is cut: for example, 100–300 split at 200 keeps 100–200 here and the new
            // rule gets 200–300. A straddling transition is removed and not recreated. In merge
            // mode every drop is copied with its own range and nothing is removed.
            List<CorridorDrop> removedOperators = new List<CorridorDrop>();

            // loop through all transitions
            foreach (CorridorDrop plopOperator in TemplateDrops)
            {
                if (!bMerge && plopOperator.StopStation <= splitStation)
                    continue;

                double startOperator = splitStation;
                // The stop is read before SetDistanceDefinition moves it to the split, so the copy
                // still runs to the original end.
                double stopOperator = plopOperator.StopStation;
                bool bCreateTemplateDrop = true;

                // Here the drop is copied with its own start and queued for removal. The queue is
                // emptied only in split mode.
                if (bMerge || plopOperator.StartStation >= splitStation)
                {
                    startOperator = plopOperator.StartStation;
                    removedOperators.Add(plopOperator);
                }
                else
                {
                    // A transition cut at the split is queued for removal, and bCreateTemplateDrop
                    // stops a copy from being made, so neither side keeps it.
                    if (plopOperator is Transition)
                    {
                        removedOperators.Add(plopOperator);
                        bCreateTemplateDrop = false;
                    }
                    else
                    {
                        // Keeps the original start method and entry and changes only the end,
                        // which becomes a given distance at splitStation.
                        DistanceDefinition definition = new DistanceDefinition(plopOperator.StartDistanceDefinitionMethod, plopOperator.StartDistanceEntry, DistanceDefinitionMethod.GivenDistance, new DistanceAlongEntry(splitStation));

                        // Cuts this drop so it ends at the split. The new rule continues from
                        // there.
                        plopOperator.SetDistanceDefinition(definition);
                    }
                }

                // add Template Drops operator
                if (bCreateTemplateDrop)
                {
                    DistanceAlongEntry startStation = new DistanceAlongEntry(startOperator);
                    DistanceAlongEntry stopStation = new DistanceAlongEntry(stopOperator);
                    // The copy keeps the source interval. Its range runs from startOperator (the
                    // split, or the original start) to the original stop.
                    DistanceEntry interval = new DistanceEntry(plopOperator.Interval);
                    DistanceDefinition distanceOperator = new DistanceDefinition(startStation, stopStation);

                    if (plopOperator is TemplateDrop)
                    {
                        // Copies the drop's template into a new Template object, passing false as
                        // the second argument. The transition branch passes true instead.
                        Template template = new Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Template((plopOperator as TemplateDrop).Template, false);
                        // Minimum start and stop transitions are set to zero on the copy, whatever
                        // the source had.
                        newCorridorRule.AddTemplateDrop ( distanceOperator, interval, template, new DistanceEntry(0), new DistanceEntry(0), objectSpace, description);
                    }
                    else
                    {
                        // add transition
                        Transition oTransition = plopOperator as Transition;
                        Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Template startTemplate = new Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Template(oTransition.StartTemplate, true);
                        Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Template stopTemplate = new Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Template(oTransition.StopTemplate, true);

                        // Both end templates are copied the same way. A null result skips the
                        // fragment copy.
                        Transition newTransition = newCorridorRule.AddTransition (distanceOperator, interval, startTemplate, stopTemplate, description);
                        if (newTransition != null && oTransition.XMLFragment != null)
                        {
                            // Only the fragment's Value is copied, into a new XMLFragment object,
                            // and only when the source has a fragment.
                            newTransition.XmlFragmentHolder.ObjectReference = new XMLFragment(oTransition.XMLFragment.Value);
                        }
                    }
                }
            }

            // remove all operator from the previously created corridor
            if (!bMerge)
            {
                // Removal waits until after the loop so TemplateDrops is not changed while it is
                // being enumerated. The dispatch is by type, so each drop goes to its own remove
                // method.
                foreach (CorridorDrop plopOperator in removedOperators)
                {
                    if (plopOperator is Transition)
                        RemoveTransition(plopOperator as Transition);
                    else
                        RemoveTemplateDrop(plopOperator as TemplateDrop);
                }
            }

        }

        //. split key stations
        private void CopySplitMergeKeyStations(CorridorRule newCorridorRule, double splitStation, bool bMerge)
        {
            // A key station moves only when it lies strictly after the split. One sitting exactly
            // on splitStation stays here. Merge copies every station and keeps the originals.
            List<KeyStation> removedKeyStations = new List<KeyStation>();

            // loop through all key stations
            foreach (KeyStation keyStation in KeyStations)
            {
                if (bMerge || keyStation.Station > splitStation)
                {
                    removedKeyStations.Add(keyStation);

                    // add new key station
                    DistanceAlongEntry keyStationDistance = new DistanceAlongEntry(keyStation.Station);
                    // The copy is rebuilt from the station value alone through AddKeyStation, so
                    // it hangs off the new rule's base horizontal.
                    newCorridorRule.AddKeyStation(keyStationDistance);
                }
            }

            // remove all old key stations
            if (!bMerge)
            {
                // Done after the loop because RemoveKeyStation changes the list that KeyStations
                // enumerates.
                foreach (KeyStation keyStation in removedKeyStations)
                    RemoveKeyStation(keyStation);
            }
        }

        //. copy all Secondary Alignments
        private void CopySplitMergeSecondaryAlignments (CorridorRule newCorridorRule, double splitStation, IObjectTracker objectSpace, bool bMerge)
        {
            // Uses the same range rules as template drops. Offsets along a straddling alignment
            // are treated as linear in station, and the alignment is cut at the split point.
            List<SecondaryAlignment> removedAlignments = new List<SecondaryAlignment>();

            // loop through all Secondary Alignments
           foreach (SecondaryAlignment secondaryAlignment in SecondaryAlignments)
            {
                if (!bMerge && secondaryAlignment.StopStation <= splitStation)
                    continue;

                // Defaults for a straddling alignment. They are replaced below when the whole
                // alignment moves or merge is on.
                double startStation = splitStation;
                double stopStation = secondaryAlignment.StopStation;
                double startOffset = 0;
                double stopOffset = secondaryAlignment.OffsetStop;

                // A whole alignment keeps its own start station and start offset.
                if (bMerge || secondaryAlignment.StartStation >= splitStation)
                {
                    removedAlignments.Add(secondaryAlignment);
                    startStation = secondaryAlignment.StartStation;
                    startOffset = secondaryAlignment.OffsetStart;
                }
                else
                {
                    // A straddling alignment has start < split < stop, so the divisor is positive.
                    // For example, 100–300 with offsets 2→6, split at 200: 2 + 4·100/200 = 4. This
                    // side becomes 100–200 with offsets 2→4, and the copy gets 200–300 with
                    // offsets 4→6.
                    startOffset = secondaryAlignment.OffsetStart + ((secondaryAlignment.OffsetStop - secondaryAlignment.OffsetStart) * (splitStation - secondaryAlignment.StartStation) / (stopStation - secondaryAlignment.StartStation));

                    // modify the old attribute of it
                    secondaryAlignment.EndDistanceEntry.Value = splitStation;
                    secondaryAlignment.EndDistanceDefinitionMethod = DistanceDefinitionMethod.GivenDistance;
                    secondaryAlignment.OffsetStop = startOffset;

                    // The cut alignment is saved before its copy is added to the new rule.
                    objectSpace.PersistChanges(secondaryAlignment);
                }

                // add Secondary Alignments
                DistanceAlongEntry startStationOperator = new DistanceAlongEntry(startStation);
                DistanceAlongEntry stopStationOperator = new DistanceAlongEntry(stopStation);
                DistanceDefinition distanceOperator = new DistanceDefinition(startStationOperator, stopStationOperator);
                // The copy points to the same SecondaryAlignmentSegment entity. It is saved only
                // if the add returned an object.
                SecondaryAlignment newAlignment = newCorridorRule.AddSecondaryAlignment(distanceOperator, secondaryAlignment.SecondaryAlignmentSegment, new OffsetEntry(startOffset), new OffsetEntry(stopOffset));

                if (newAlignment != null)
                    objectSpace.PersistChanges(newAlignment);
            }

            // remove all secondary alignment from the previously created corridor
           if (!bMerge)
           {
               // In merge mode the originals are kept, so both rules hold the alignments.
               foreach (SecondaryAlignment secondaryAlignment in removedAlignments)
                   RemoveSecondaryAlignment(secondaryAlignment);
            }
        }


        //. copy all End Condition Exceptions
        private void CopySplitMergeEndConditionExceptions (CorridorRule newCorridorRule, double splitStation, IObjectTracker objectSpace, bool bMerge)
        {
            // In split mode, an exception whose stop is not past the split is left alone. A
            // TransitionLeft or TransitionRight exception that reaches past the split is removed
            // and never copied. Any other exception starting at or after the split moves whole.
            // One that straddles the split is copied from the split onward and cut here. Merge
            // copies all of them and removes none.
            List<EndConditionExceptions> removedOperators = new List<EndConditionExceptions>();

            // loop through all End Condition Exceptions
            foreach (EndConditionExceptions ecException in EndConditionExceptions)
            {
                if (bMerge || ecException.StopStation > splitStation)
                {
                    double startStation = splitStation;
                    double stopStation = ecException.StopStation;
                    bool bStart = false;

                    // Transition modes join the removal list even when they straddle the split, so
                    // they are not cut.
                    if (bMerge || (ecException.StartStation >= splitStation) || ecException.Mode.Value == EndConditionExceptionsMode.TransitionLeft ||
                         ecException.Mode.Value == EndConditionExceptionsMode.TransitionRight)
                    {
                        removedOperators.Add(ecException);
                        bStart = true;
                        startStation = ecException.StartStation;
                    }

                    // add End Condition Exceptions operator
                    if (bMerge || (ecException.Mode.Value != EndConditionExceptionsMode.TransitionLeft &&
                        ecException.Mode.Value != EndConditionExceptionsMode.TransitionRight))
                    {
                        DistanceAlongEntry startStationOperator = new DistanceAlongEntry(startStation);
                        DistanceAlongEntry stopStationOperator = new DistanceAlongEntry(stopStation);
                        DistanceDefinition distanceOperator = new DistanceDefinition(startStationOperator, stopStationOperator);
                        // The copy gets the source Description as its label and the same mode,
                        // over the computed range.
                        EndConditionExceptions newException = newCorridorRule.AddEndConditionExceptions (distanceOperator, ecException.Description, ecException.Mode.Value);

                        // Its Value becomes the string the source's GetXml(objectSpace) returns,
                        // and it is then saved.
                        newException.Value = ecException.GetXml(objectSpace);
                        objectSpace.PersistChanges(newException);
                    }

                    // if operator not remove
                    if (!bStart)
                    {
                        // bStart is false only for a straddling exception in a non-transition
                        // mode. Only its end moves to the split; its start stays where it was.
                        ecException.EndDistanceEntry.Value = splitStation;
                        ecException.EndDistanceDefinitionMethod = DistanceDefinitionMethod.GivenDistance;
                    }
                }
            }

            // remove all operator from the previously created corridor
            if (!bMerge)
            {
                foreach (EndConditionExceptions oOperator in removedOperators)
                    RemoveEndConditionExceptions(oOperator);
            }
        }

        //. copy all Point Controls
        private void CopySplitMergePointControls (CorridorRule newCorridorRule, double splitStation, IObjectTracker objectSpace, bool bMerge)
        {
            // Uses the same range rules as secondary alignments. The horizontal and vertical
            // offsets are each interpolated linearly at the split. For example, horizontal 0→10
            // over 100–200 split at 150 gives 5: this side ends at 5 and the copy starts at 5.
            List<PointControl> removedOperators = new List<PointControl>();

            // loop through all Point Controls
            foreach (PointControl pointControl in PointControls)
            {
                if (bMerge || pointControl.StopStation > splitStation)
                {
                    double startStation = splitStation;
                    double stopStation = pointControl.StopStation;
                    double startHorizontalOffset = 0.0;
                    double stopHorizontalOffset = pointControl.HorizontalStopOffset;
                    double startVerticalOffset = 0.0;
                    double stopVerticalOffset = pointControl.VerticalStopOffset;

                    // A whole point control keeps its own start station and both start offsets.
                    if (bMerge || pointControl.StartStation >= splitStation)
                    {
                        removedOperators.Add(pointControl);
                        startStation = pointControl.StartStation;
                        startHorizontalOffset = pointControl.HorizontalStartOffset;
                        startVerticalOffset = pointControl.VerticalStartOffset;
                    }
                    else
                    {
                        // The divisor is positive here because a straddling control has start <
                        // split < stop.
                        startHorizontalOffset = pointControl.HorizontalStartOffset + ((pointControl.HorizontalStopOffset - pointControl.HorizontalStartOffset) * (splitStation - pointControl.StartStation) / (stopStation - pointControl.StartStation));
                        startVerticalOffset = pointControl.VerticalStartOffset + ((pointControl.VerticalStopOffset - pointControl.VerticalStartOffset) * (splitStation - pointControl.StartStation) / (stopStation - pointControl.StartStation));

                        // modify the old attribute of it
                        pointControl.EndDistanceEntry.Value = splitStation;
                        pointControl.EndDistanceDefinitionMethod = DistanceDefinitionMethod.GivenDistance;
                        pointControl.HorizontalStopOffset = startHorizontalOffset;
                        pointControl.VerticalStopOffset = startVerticalOffset;
                        // The cut original is saved with its new end and its interpolated stop
                        // offsets.
                        objectSpace.PersistChanges(pointControl);
                    }

                    // add Point Controls operator
                    DistanceAlongEntry startStationOperator = new DistanceAlongEntry(startStation);
                    DistanceAlongEntry stopStationOperator = new DistanceAlongEntry(stopStation);
                    DistanceDefinition distanceOperator = new DistanceDefinition(startStationOperator, stopStationOperator);
                    // The copy is created with only its range. The properties below are filled in
                    // from the source.
                    PointControl newPointControl = newCorridorRule.AddPointControl(distanceOperator);

                    // original
                    newPointControl.Description = pointControl.Description;
                    newPointControl.PointName = pointControl.PointName;
                    newPointControl.Mode = pointControl.Mode;
                    newPointControl.ControlType = pointControl.ControlType;

                    // for HVControlAlignment and HVControlVerticalDifference
                    if (newPointControl.ControlType == PointControlType.HVControlAlignment || newPointControl.ControlType == PointControlType.HVControlVerticalDifference)
                    {
                        // Only the alignment-style control types take the source's plan element.
                        newPointControl.PlanElement = pointControl.PlanElement;
                        if (newPointControl.PlanElement != null && newPointControl.PlanElement.RepresentationOf != null)
                            newPointControl.PlanElement = newPointControl.PlanElement.RepresentationOf as LinearEntity;
                    }

                    // for Vertical or Both mode
                    if (newPointControl.Mode.Value == PointControlMode.Vertical ||
                       newPointControl.Mode.Value == PointControlMode.Both)
                    {
                        // The profile element is copied only when the mode includes the vertical
                        // direction.
                        newPointControl.ProfileElement = pointControl.ProfileElement;
                    }

                    if (newPointControl.ControlType == PointControlType.HVControlStyle)
                    {
                        // The remaining blocks each copy only the fields that belong to the
                        // control type.
                        newPointControl.FeatureDefinition = pointControl.FeatureDefinition;
                        newPointControl.FeatureDefinitionRange = pointControl.FeatureDefinitionRange;
                    }

                    if (newPointControl.ControlType == PointControlType.HVControlCorridorPoint)
                    {
                        newPointControl.ReferenceCorridor = pointControl.ReferenceCorridor;
                        newPointControl.ReferenceFeature  = pointControl.ReferenceFeature;
                    }

                    if (newPointControl.ControlType == PointControlType.HVControlSuper)
                    {
                        newPointControl.Superelevation = pointControl.Superelevation;
                        newPointControl.SuperelevationReferencePoint = pointControl.SuperelevationReferencePoint;
                    }

                    if (newPointControl.ControlType == PointControlType.HVControlElevationGrade)
                    {
                        // The ElevationGrade type gets both elevation and grade, through two
                        // separate checks.
                        newPointControl.Elevation = pointControl.Elevation;
                    }

                    if (newPointControl.ControlType == PointControlType.HVControlElevationGrade)
                    {
                        newPointControl.Grade = pointControl.Grade;
                    }

                    newPointControl.UseAsSecondaryAlignment = pointControl.UseAsSecondaryAlignment;
                    newPointControl.Priority = pointControl.Priority;
                    // Offsets are set last. They use the interpolated starts and the source's stop
                    // offsets.
                    newPointControl.HorizontalStartOffset = startHorizontalOffset;
                    newPointControl.HorizontalStopOffset = stopHorizontalOffset;
                    newPointControl.VerticalStartOffset = startVerticalOffset;
                    newPointControl.VerticalStopOffset = stopVerticalOffset;
                }
            }

            // remove all operator from the previously created corridor
            if (!bMerge)
           {
               // In merge mode every control stays in both rules.
               foreach (PointControl pointControl in removedOperators)
                   RemovePointControl(pointControl);
            }
        }


        //. copy all Parametric Constraints
        private void CopySplitMergeParametricConstraints(CorridorRule newCorridorRule, double splitStation, IObjectTracker objectSpace, bool bMerge)
        {
            // Uses the same range rules as the other elements. The constraint value is
            // interpolated at the split. For example, value 10→20 over 0–100 split at 25 gives
            // 12.5: this side ends at 12.5 and the copy starts there.
            List<ParametricConstraint> removedOperators = new List<ParametricConstraint>();

            // loop through all Parametric Constraints
            foreach (ParametricConstraint oParametric in ParametricConstraints)
            {
                if (bMerge || oParametric.StopStation > splitStation)
                {
                    double startStation = splitStation;
                    double stopStation = oParametric.StopStation;
                    double startValue = 0.0;
                    double stopValue = oParametric.StopValue;

                    if (bMerge || oParametric.StartStation >= splitStation)
                    {
                        removedOperators.Add(oParametric);
                        startStation = oParametric.StartStation;
                        startValue = oParametric.StartValue;
                    }
                    else
                    {
                        // Start < split < stop holds in this branch, so the division is safe.
                        startValue = oParametric.StartValue + ((oParametric.StopValue - oParametric.StartValue) * (splitStation - oParametric.StartStation) / (stopStation - oParametric.StartStation));

                        // modify the old attribute of it
                        oParametric.EndDistanceEntry.Value = splitStation;
                        oParametric.EndDistanceDefinitionMethod = DistanceDefinitionMethod.GivenDistance;
                        oParametric.StopValue = startValue;
                        // The cut original is saved with its new end and stop value.
                        objectSpace.PersistChanges(oParametric);
                    }

                    // add Parametric Constraint operator
                    DistanceAlongEntry startStationOperator = new DistanceAlongEntry(startStation);
                    DistanceAlongEntry stopStationOperator = new DistanceAlongEntry(stopStation);
                    DistanceDefinition distanceOperator = new DistanceDefinition(startStationOperator, stopStationOperator);
                    // The copy keeps the label and type, with start value startValue and the
                    // source stop value.
                    ParametricConstraint newParametricConstraint = newCorridorRule.AddParametricConstraint (distanceOperator, oParametric.Label, oParametric.Type, startValue, stopValue);

                    if (newParametricConstraint != null)
                        objectSpace.PersistChanges(newParametricConstraint);
                }
            }

            // remove all operator from the previously created corridor
            if (!bMerge)
           {
               // Removed from this rule only in split mode.
               foreach (ParametricConstraint oParametric in removedOperators)
                   RemoveParametricConstraint(oParametric);
            }
        }

        //. copy all target aliases
        private void CopyTargetAliases (CorridorRule newCorridorRule, double splitStation, IObjectTracker objectSpace)
        {
            // loop through all Target Aliases
            foreach (TargetAlias targetAlias in TargetAliases)
            {
                // Every alias is copied by name into the new rule. The originals stay here in both
                // split and merge mode.
                TargetAlias newAlias = newCorridorRule.TargetAliases.Add(targetAlias.Name);

                //. add alias
                foreach (Entity entity in targetAlias.AliasList)
                    newAlias.Add(entity);

                // The alias type and closest-match flag are copied after the entity list is
                // filled, and then the alias is saved.
                newAlias.TargetAliasType = targetAlias.TargetAliasType;
                newAlias.UseClosest = targetAlias.UseClosest;

                objectSpace.PersistChanges(newAlias);
            }
        }

        //. copy all Curve Widening
        private void CopySplitMergeCurveWidening(CorridorRule newCorridorRule, double splitStation, IObjectTracker objectSpace, bool bMerge)
        {
            // Uses the same range rules, but nothing is interpolated. A straddling widening only
            // has its end moved to the split, and the copy starts there.
            List<CurveWidening> removedOperators = new List<CurveWidening>();

            // loop through all Curve Wideing
            foreach (CurveWidening curveWidening in CurveWideningList)
            {
                if (bMerge || curveWidening.StopStation > splitStation)
                {
                    double startStation = splitStation;
                    double stopStation = curveWidening.StopStation;
                
                    if (bMerge || curveWidening.StartStation >= splitStation)
                    {
                        removedOperators.Add(curveWidening);
                        startStation = curveWidening.StartStation;
                    }
                    else
                    {
                        // modify the old attribute of it
                        curveWidening.EndDistanceEntry.Value = splitStation;
                        curveWidening.EndDistanceDefinitionMethod = DistanceDefinitionMethod.GivenDistance;
                        // The cut original is saved with its new end.
                        objectSpace.PersistChanges(curveWidening);
                    }

                    // add Curve Widenig operator
                    DistanceAlongEntry startStationOperator = new DistanceAlongEntry(startStation);
                    DistanceAlongEntry stopStationOperator = new DistanceAlongEntry(stopStation);
                    DistanceDefinition distanceOperator = new DistanceDefinition(startStationOperator, stopStationOperator);
                    CurveWidening newCurveWidening = newCorridorRule.AddCurveWidening(distanceOperator);

                    // Every descriptive and table setting is copied onto the new widening before
                    // it is saved.
                    newCurveWidening.Description = curveWidening.Description;
                    newCurveWidening.Enabled = curveWidening.Enabled;
                    newCurveWidening.Overlap = curveWidening.Overlap;
                    newCurveWidening.PointName = curveWidening.PointName;
                    newCurveWidening.Priority = curveWidening.Priority;
                    newCurveWidening.TransitionOnTangent = curveWidening.TransitionOnTangent;
                    newCurveWidening.UseSpiralLengthForTransition = curveWidening.UseSpiralLengthForTransition;
                    newCurveWidening.WideningTableFileName = curveWidening.WideningTableFileName;

                    if (newCurveWidening != null)
                        objectSpace.PersistChanges(newCurveWidening);
                }
            }

            // remove all operator from the previously created corridor
            if (!bMerge)
            {
                // Done after the loop because RemoveCurveWidening changes CurveWideningList, which
                // the loop above enumerates.
                foreach (CurveWidening oOperator in removedOperators)
                    RemoveCurveWidening(oOperator);
            }
        }

        //. copy references
        private void CopyReferences (CorridorRule corridorRule)
        {
            // Each external reference is added to the new rule. This rule keeps its own
            // references.
            foreach (Entity externalEntity in ExternalReferencedEntities)
            {
                corridorRule.AddExternalReference(externalEntity);
            }
        }

        //. add clipping references into the newly created corridor rule after spliting the original corridor
        private void CopyClippingReferences(CorridorRule corridorRule, CivilModel civilModel, IObjectTracker objectSpace, PlanSpace planSpace)
        {
            // Reads this corridor's clipping polygon and boolean surface entity, and copies the
            // polygon's perimeter entities into a separate list.
            ComplexPolygon clippingPolygon = null;
            clippingPolygon = this.TargetCorridor.ClippingPolygon;

            List<LinearEntity> polygonClippingPerimeters = null;
            if (clippingPolygon != null)
            {
                polygonClippingPerimeters = new List<LinearEntity>(clippingPolygon.LinearEntities);
            }

            MeshSurfaceEntity booleanSurfaceClippingPerimeter = null;
            booleanSurfaceClippingPerimeter = this.TargetCorridor.BooleanSurfaceEntity;

            // Stays null when the corridor has no boolean surface, and is passed on as null in
            // that case.
            List<MeshSurfaceEntity> booleanSurfaceClippingPerimeters = null;

            if (booleanSurfaceClippingPerimeter != null)
            {
                booleanSurfaceClippingPerimeters = new List<MeshSurfaceEntity>() { booleanSurfaceClippingPerimeter };
            }

            // A boolean surface alone does not trigger any call. The inner check also needs a
            // union-rule clipping polygon.
            if (clippingPolygon != null || booleanSurfaceClippingPerimeter != null)
            {
                // Only copy if we have a perimeter and the complex polygon has a valid ComplexPolygonUnion rule
                // initialized with these perimeters. Otherwise it means that the corirdor rule has its complex polygon
                // consisting solely of an Extents rule and we don't need to copy anything since two corridors who have
                // complex polygons consisting of extents rules do not need to ever communicate this membership information.
                if (clippingPolygon != null && clippingPolygon.GeometricRule is ComplexPolygonByPolygonUnionRule)
                {
                    // We must make a call to add PolygonClippingPerimeters into the new corridor.
                    // This will add the child corridor to our linear entities. Then the method
                    // which was already called, will populate the new child corridor section of
                    // the new polygon rule. Finaly, a second call is made to set the perimeters
                    // that now include the new child clipping corridors. This order is important
                    // because you cannot add new perimeters to the corridor without adding them
                    // to the rule. So the ortder must be addchildreference call, set perimeters call.
                    corridorRule.TargetCorridor.AddClippingPerimeters(objectSpace, polygonClippingPerimeters, booleanSurfaceClippingPerimeters, null, null);
                }
            }
        }

        #endregion

        #region Base entity class interface

        /// <summary>
        /// C# marks base access inside an iterator as unverifiable, so the base call is wrapped in
        /// this ordinary method.
        /// </summary>
        private IEnumerable<BaseCorridorElement> GetBaseBaseCorridorElements()
        {
            return base.GetBaseCorridorElements ();
        }

        /// <summary>
        /// The sequence is lazy. It yields the base elements, then secondary alignments, end
        /// condition exceptions and curve widening, reading the fields as they are at enumeration
        /// time. Key stations are not yielded here; they appear only through
        /// InternalReferencedEntities.
        /// </summary>
        protected override IEnumerable<BaseCorridorElement> GetBaseCorridorElements()
        {
            //first we return the base entities coming from the couche reference
            foreach (BaseCorridorElement crossSection in GetBaseBaseCorridorElements ())
                yield return crossSection;

            //then we return all the secondary alignments (these cannot contain cross sections)
            foreach (SecondaryAlignment secondaryAlignment in m_secondaryAlignmentList)
                yield return secondaryAlignment;

            //then we return all the end condition exceptions (these cannot contain cross sections)
            foreach (EndConditionExceptions endConditionExceptions in m_endConditionExceptionsList)
                yield return endConditionExceptions;

            //then we return all the curve widening objects (these cannot contain cross sections)
            foreach (CurveWidening curveWidening in m_curveWideningList)
                yield return curveWidening;
        }

        #endregion

        #region Protected properties

        /// <summary>
        /// The internal setters replace the whole list object. The public collection properties,
        /// the Add and Remove methods and the iterators then all use the new one.
        /// </summary>
        internal IList SecondaryAlignmentList
        {
            get { return m_secondaryAlignmentList; }

            set { m_secondaryAlignmentList = value; }
        }

        internal IList KeyStationList
        {
            get { return m_keyStationList; }

            set { m_keyStationList = value; }
        }

        internal IList EndConditionExceptionsList
        {
            get { return m_endConditionExceptionsList; }

            set { m_endConditionExceptionsList = value; }
        }

        internal IList CurveWideningList
        {
            get { return m_curveWideningList; }

            set { m_curveWideningList = value; }
        }

        /// <summary>
        /// Returns false when the base rules the change out. Returns true when there is no target
        /// corridor. Returns false for a relationship change embedded in the current settings
        /// object, matched with ==. Everything else counts as an impact.
        /// </summary>
        protected override bool HasImpact(ObjectChangeInfo changeInfo)
        {
            // check on the change info if the change can impact this object
            if (!base.HasImpact(changeInfo))
                return false;

            // do not evaluate if a "feature settings" iud change
            if (TargetCorridor == null)
                return true;

            bool ret = true;

            if (changeInfo.CLRObject == Settings && changeInfo.IsOnEmbedded && changeInfo.EmbeddedObjectChange.IsOnRelationship)
                ret = false;

            return ret;
        }

        /// <summary>
        /// Wrapper for the same reason as GetBaseBaseCorridorElements: base access inside the
        /// iterator below would be unverifiable.
        /// </summary>
        private IEnumerable<Entity> GetBaseInternalReferencedEntities()
        {
            return base.InternalReferencedEntities;
        }

        /// <summary>
        /// Yields the base entities, then the parameter behind each key station's station entry. A
        /// key station with no entry or no parameter adds nothing.
        /// </summary>
        protected override IEnumerable<Entity> InternalReferencedEntities
        {
            get
            {
                foreach (Entity baseEntity in GetBaseInternalReferencedEntities ())
                    yield return baseEntity;

                //  for a key station
                foreach (KeyStation keyStation in m_keyStationList)
                    if (keyStation.StationEntry != null && keyStation.StationEntry.Parameter != null)
                        yield return keyStation.StationEntry.Parameter;
            }
        }
 
        #endregion

        #region Specific methods

        /// <summary>
        /// Adds nothing to the report and does not call the base implementation.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
        }

        #endregion

        #region Internal constant

            /// <summary>
            /// Fixed, process-wide tag identifier exposed as a public static readonly Guid.
            /// </summary>
            public static readonly Guid TAG_CorridorBaseLineRule = new Guid ("{732C157D-F76D-4947-94CE-846067199BC3}");

        #endregion
    }

}
