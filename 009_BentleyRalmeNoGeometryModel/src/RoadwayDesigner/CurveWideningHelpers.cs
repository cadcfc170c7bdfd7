/*
 * Builds curve widening along a corridor's horizontal geometry. LoadTable reads a text widening
 * table into WideningTableEntry rows and reports whether the table is keyed by cant instead of
 * radius. GetCurveInfo groups the plan geometry's sub-elements into curve sets and records each
 * set's stations, signed radius and cant. AddPointControls takes that table, the cant flag and the
 * curve list, looks up each set's widening, moves its transition boundaries and splits overlaps
 * with the neighbouring set. It then hands each set to AddControls, which creates point controls
 * on the base corridor rule or reuses them from the front of a shared pointControlRules list.
 */
using System;
using System.Collections;
using System.IO;
using System.Collections.Generic;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.Regression;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.DomainModel.Paths;
using Bentley.Civil.RoadwayDesigner;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Dgn.ForwardProcessing.RoadwayDesigner;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    /// <summary>
    /// Every member is static and works only through its parameters. The one piece of state shared
    /// between calls is the curve set id that SetCurveSetIds writes into each sub-element's
    /// UserData.
    /// </summary>
    public class CurveWideningHelpers
    {
        /// <summary>
        /// Replaces the contents of wideningTable with one entry per data row of the file at the
        /// path RDManager resolves. If that file does not exist, the list is left as it was and
        /// useCant ends false. Data rows are non-empty lines whose first character is not '*' or
        /// ';'. Every other line is a comment, and a comment containing "cant" in any letter case
        /// switches useCant on, so the first column is then read by LookupRates as a cant.
        /// </summary>
        public static void LoadTable(String wideningTableFileName, IList wideningTable, ref bool useCant)
        {
            // Reset before anything else, so a missing file or a table with no cant comment always
            // reports radius mode.
            useCant = false;
            string pathName = RDManager.Instance.GetDmsPath(wideningTableFileName);
            if (File.Exists(pathName))
            {
                using (StreamReader reader = new StreamReader(pathName))
                {
                    if (reader != null)
                    {
                        // Every column read below is multiplied by this ratio, including the first
                        // one, which may hold a cant.
                        double unitsRatio = FormatSettingsConstants.GetMasterUnitsToMeters();

                        /// Update the delimitor settings before processing line by line
                        /// 
                        TemplateHelpers.SetDelimitor();

                        // The table is cleared only once the file is open, so a missing file keeps
                        // any earlier rows.
                        wideningTable.Clear();

                        string line = null;
                        while ((line = reader.ReadLine()) != null)
                        {
                            // An empty line also falls into the else branch, where it cannot
                            // contain "cant" and so changes nothing.
                            if (line.Length > 0 && line[0] != '*' && line[0] != ';')
                            {
                                // Split string at delimiters
                                //
                                string[] separator = { " ", "\t" };
                                // Runs of spaces and tabs count as one separator, so columns may
                                // be aligned with any mix of them.
                                string[] words = line.Split(separator, StringSplitOptions.RemoveEmptyEntries);
                                for (int iWord = 0; iWord < words.Length; ++iWord)
                                {
                                    words[iWord] = words[iWord].Trim();
                                }

                                WideningTableEntry wideningEntry = new WideningTableEntry();

                                // RemoveEmptyEntries already drops empty words, so reading
                                // normally starts at the first word. The check below would only
                                // skip one column if the first word were empty.
                                int indx = 0;
                                if (words.Length > 0)
                                {
                                    if (words[0] == null || words[0].Length == 0)
                                    {
                                        indx = 1;
                                    }
                                }

                                // Columns are read left to right in this fixed order: radius,
                                // inside width, inside length, outside width, outside length,
                                // inside additional spiral length, outside additional spiral
                                // length. Missing trailing columns stay 0 and extra columns are
                                // ignored. For example, with a ratio of 1 the row "150 0.6 30 0.4
                                // 25" gives Radius 150, inside 0.6 and 30, outside 0.4 and 25, and
                                // both additional lengths 0.
                                if (indx < words.Length)
                                {
                                    wideningEntry.Radius = TemplateHelpers.ConvertToDouble(words[indx++]) * unitsRatio;
                                }

                                if (indx < words.Length)
                                {
                                    wideningEntry.InsideTransitionWidth = TemplateHelpers.ConvertToDouble(words[indx++]) * unitsRatio;
                                }

                                if (indx < words.Length)
                                {
                                    wideningEntry.InsideTransitionLength = TemplateHelpers.ConvertToDouble(words[indx++]) * unitsRatio;
                                }

                                if (indx < words.Length)
                                {
                                    wideningEntry.OutsideTransitionWidth = TemplateHelpers.ConvertToDouble(words[indx++]) * unitsRatio;
                                }

                                if (indx < words.Length)
                                {
                                    wideningEntry.OutsideTransitionLength = TemplateHelpers.ConvertToDouble(words[indx++]) * unitsRatio;
                                }

                                if (indx < words.Length)
                                {
                                    wideningEntry.InsideAdditionalSpiralLength = TemplateHelpers.ConvertToDouble(words[indx++]) * unitsRatio;
                                }

                                if (indx < words.Length)
                                {
                                    wideningEntry.OutsideAdditionalSpiralLength = TemplateHelpers.ConvertToDouble(words[indx++]) * unitsRatio;
                                }

                                // Rows are kept in file order and never sorted. LookupRates relies
                                // on that order, scanning forward in cant mode and backward in
                                // radius mode.
                                wideningTable.Add(wideningEntry);
                            }
                            else
                            {
                                line = line.ToLower();
                                // The match is on a substring, so any comment line mentioning the
                                // word anywhere turns cant mode on.
                                if (line.Contains("cant"))
                                {
                                    useCant = true;
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns a CurveSetInfo for each supported curve set of the base horizontal's plan
        /// geometry that lies wholly between the widening's start and stop stations, in order along
        /// the path. Only a LinearComplex of positive length with at least one sub-element is
        /// examined; anything else yields an empty list. All stations are distances along the whole
        /// complex, found by projecting a sub-element's start or end point onto it.
        /// </summary>
        public static IList GetCurveInfo(CurveWidening curveWidening, bool useCant)
        {
            IList curveInfoArray = new ArrayList();

            LinearElement pathLinear = curveWidening.BaseCorridorRule.BaseHorizontal.PlanGeometry;
            if (pathLinear != null && pathLinear.Length > 0.0)
            {
                LinearComplex pathLinearComplex = pathLinear as LinearComplex;
                if (pathLinearComplex != null)
                {
                    LinearElement[] subLinearElements = pathLinearComplex.GetSubLinearElements();
                    if (subLinearElements != null && subLinearElements.Length > 0)
                    {
                        // Tags every element's UserData with a set id, which ExtractCurveSet and
                        // its helpers use to group neighbours. The returned count is not needed
                        // here.
                        CurveWideningHelpers.SetCurveSetIds(subLinearElements);

                        int index = 0;
                        while (index < subLinearElements.Length)
                        {
                            // These stay -1 only if ExtractCurveSet leaves them untouched, in
                            // which case the loop simply steps one element forward.
                            int begin = -1;
                            int end = -1;

                            /// Extract a curve set from geometry -- simple, spiral-curve-spiral, vertical or SCSCS etc
                            /// <begin> and <end> is the index of the geometry that is part of the curve set, inclusive
                            /// 
                            CurveSetType curveSetType = ExtractCurveSet(ref begin, ref end, subLinearElements, index);
                            // NoCurve and UnSupported sets produce no entry, but the loop still
                            // jumps past the whole set.
                            if (curveSetType != CurveSetType.NoCurve)
                            {
                                if (curveSetType != CurveSetType.UnSupported)
                                {
                                    /// Assumes the curves are sorted properly - B to E direction
                                    /// 
                                    CurveWideningHelpers.CurveSetInfo crvInfo = new CurveWideningHelpers.CurveSetInfo();
                                    // Starts at the largest double so the first arc compared below
                                    // replaces it. Each supported set type contains at least one
                                    // arc, so Radius ends as a real signed arc radius.
                                    crvInfo.Radius = double.MaxValue;

                                    /// Check whether there is a spiral prior to the curve
                                    /// 
                                    if (subLinearElements[begin] != null && (subLinearElements[begin] is Spiral || subLinearElements[begin] is LineString))
                                    {
                                        crvInfo.HasStartSpiral = true;
                                        crvInfo.StartSpiral = CurveWideningHelpers.GetElementStartStation(pathLinearComplex, begin);
                                        crvInfo.StartCurve = CurveWideningHelpers.GetElementEndStation(pathLinearComplex, begin);
                                    }
                                    else
                                    {
                                        /// No spiral exist - use the curve start station instead
                                        /// 
                                        crvInfo.HasStartSpiral = false;
                                        // Without a leading spiral both stations sit at the curve
                                        // start, so there is no transition length to use later.
                                        crvInfo.StartCurve = CurveWideningHelpers.GetElementStartStation(pathLinearComplex, begin);
                                        crvInfo.StartSpiral = crvInfo.StartCurve;

                                        // When the set opens with an arc, its radius and cant are
                                        // taken here. The loop below visits the same arc again and
                                        // yields the same values.
                                        CircularArc crv = subLinearElements[begin] as CircularArc;
                                        if (crv != null)
                                        {
                                            double signedMultiplier = 1.0;
                                            // The sign records turn direction: an arc of radius
                                            // 300 with a negative sweep angle stores -300.
                                            if (crv.SweepAngle < 0)
                                            {
                                                signedMultiplier = -1.0;
                                            }
                                            crvInfo.Radius = crv.Radius * signedMultiplier;

                                            if (useCant)
                                            {
                                                /// RD API needs element name
                                                string baseHorizontalName = curveWidening.BaseCorridorRule.BaseHorizontal.Name;

                                                /// RD API needs geometry index
                                                /// 
                                                int geomIndex = begin;

                                                double cant = RDManager.Instance.ComputeCantByIndex(baseHorizontalName, geomIndex);
                                                crvInfo.AppliedCant = cant;
                                            }
                                        }
                                    }

                                    /// Loop from the 'B' to 'E'
                                    /// 
                                    for (int ii = begin; ii <= end; ++ii)
                                    {
                                        CircularArc crv = subLinearElements[ii] as CircularArc;
                                        if (crv != null)
                                        {
                                            // Keeps the tightest arc by absolute radius, with the
                                            // sign of the arc that won. An SCSCS set with arcs of
                                            // 400 and -250 stores -250.
                                            if (Math.Abs(crvInfo.Radius) > Math.Abs(crv.Radius))
                                            {
                                                double signedMultiplier = 1.0;
                                                if (crv.SweepAngle < 0)
                                                {
                                                    signedMultiplier = -1.0;
                                                }
                                                crvInfo.Radius = crv.Radius * signedMultiplier;  /// Store the tightest curve radius for this curve set  
                                            }

                                            if (useCant)
                                            {
                                                /// RD API needs element name
                                                string baseHorizontalName = curveWidening.BaseCorridorRule.BaseHorizontal.Name;

                                                /// RD API needs geometry index
                                                /// 
                                                int geomIndex = ii;

                                                double cant = RDManager.Instance.ComputeCantByIndex(baseHorizontalName, geomIndex);
                                                // Keeps the largest absolute cant among the set's
                                                // arcs, sign included.
                                                if (Math.Abs(cant) > Math.Abs(crvInfo.AppliedCant))
                                                {
                                                    crvInfo.AppliedCant = cant; /// Store the max cant for this curve set  
                                                }
                                            }
                                            // Overwritten by each arc, so it ends at the end
                                            // station of the set's last arc.
                                            crvInfo.EndCurve = CurveWideningHelpers.GetElementEndStation(pathLinearComplex, ii);
                                        }
                                    }

                                    /// Check whether there is a spiral after the curve
                                    /// 
                                    if (subLinearElements[end] != null && (subLinearElements[end] is Spiral || subLinearElements[end] is LineString))
                                    {
                                        crvInfo.HasEndSpiral = true;
                                        // A trailing spiral from 700 to 750 after a curve ending
                                        // at 700 gives EndCurve 700 and EndSpiral 750.
                                        crvInfo.EndSpiral = CurveWideningHelpers.GetElementEndStation(pathLinearComplex, end);
                                    }
                                    else
                                    {
                                        /// No spiral exist - use the curve end station instead
                                        /// 
                                        crvInfo.HasEndSpiral = false;
                                        crvInfo.EndSpiral = crvInfo.EndCurve;
                                    }

                                    // A set that starts before StartStation or ends after
                                    // StopStation is dropped entirely, not clipped. The test uses
                                    // the spiral stations, which equal the curve stations when a
                                    // set has no spiral.
                                    if (crvInfo.StartSpiral >= curveWidening.StartStation && crvInfo.EndSpiral <= curveWidening.StopStation)
                                    {
                                        curveInfoArray.Add(crvInfo);
                                    }
                                }
                            }

                            // Jumping to end and then incrementing makes the next pass start at
                            // the first element after this set, so each set is examined once.
                            if (end != -1)
                            {
                                index = end;  /// Move the loop index for the next round    
                            }
                            ++index;
                        }
                    }
                }
            }

            return curveInfoArray;
        }


        /// <summary>
        /// Turns each CurveSetInfo into point controls. For each set it reads the named template
        /// point's offset at the set's outer stations, picks the inside or outside widening from
        /// the table and moves the transition boundaries. A set is emitted one step late: it is
        /// held in prevCrvInfo, with its width in prevWidth, so its end can still be trimmed
        /// against the next widened set. The final entry is emitted as soon as it is reached. Sets
        /// whose point is missing from either template are skipped.
        /// </summary>
        public static void AddPointControls(CurveWidening curveWidening, IObjectTracker objectSpace, IList curveInfoArray, IList wideningTable, bool useCant, IList pointControlRules)
        {
            TemplatePointData templateDictionary = RDManager.Instance.GetTemplatePointData;
            ObjectKey baseObjectKey = objectSpace.GetObjectKey(curveWidening.CorridorRule.TargetCorridor);            
            if (baseObjectKey != null)
            {
                string corrName = baseObjectKey.ToString();
            }
            /// Create point control for each curve
            /// 
            CurveSetInfo prevCrvInfo = null;
            CurveSetInfo crvInfo = null;
            double prevWidth = 0.0;
            double dWidth = 0.0;
            for (int index = 0; index < curveInfoArray.Count; ++index)
            {
                // Copied so that the sign flip and boundary moves below leave the entries of
                // curveInfoArray unchanged.
                crvInfo = (curveInfoArray[index] as CurveWideningHelpers.CurveSetInfo).Copy();

                ///
                /// Lookup Dms for the width of the curve
                /// In Dms, negative value to the right of the horizontal geometry, positive value to the left
                /// In Terrain model, positive to the right, negative to the left
                /// So, Flip the sign before lookup Dms to get the correct side of the widening table to use
                ///
                bool bFoundStartSpiral = false;
                bool bFoundEndSpiral = false;
                double startSpiralOffset = 0.0;
                double endSpiralOffset = 0.0;
                double width = 0.0;

                /// Stations at the beginning and end of the horizontal geometry(spiral or cord, whichever is available), 
                /// to be used to return the point offsets                
                /// 
                TemplateDrop tDrop = CorridorRuleHelpers.FindTemplateDrop(curveWidening.BaseCorridorRule, crvInfo.StartSpiral);
                // Offsets come from the templates dropped at the set's outer stations. Both must
                // contain the point, or the set is not widened.
                if (tDrop != null)
                {
                    bFoundStartSpiral = TemplateHelpers.GetPointCoordinates(tDrop.Template.Value, curveWidening.PointName,
                                                                            ref startSpiralOffset, ref width);
                }

                tDrop = CorridorRuleHelpers.FindTemplateDrop(curveWidening.BaseCorridorRule, crvInfo.EndSpiral);
                if (tDrop != null)
                {
                    bFoundEndSpiral = TemplateHelpers.GetPointCoordinates(tDrop.Template.Value, curveWidening.PointName,
                                                                          ref endSpiralOffset, ref width);
                }

                if (bFoundStartSpiral == true && bFoundEndSpiral == true)
                {
                    dWidth = 0.0;
                    // Only width and transition length are reset by LookupRates when no row
                    // matches. The additional length therefore relies on starting at 0 here.
                    double transLen = 0.0;
                    double additionalSpiralLength = 0.0;

                    // The negated radius stays in crvInfo and reaches AddControls, where its sign
                    // decides the widening side of a point at zero offset.
                    crvInfo.Radius = crvInfo.Radius * (-1); // Dms and Terrain model have opposite sign, LookupRate() uses a Dms value for the widening table
                    // The inside columns are used when the point has a non-zero offset with the
                    // same sign as the flipped radius; an offset near 0 always takes the outside
                    // columns. For example, a flipped radius of -300 and an offset of -3.6
                    // multiply to a positive number, so inside. In cant mode the table is searched
                    // by AppliedCant, but the radius sign still chooses the side.
                    if (!ComparisonHelpers.DistancesNearEqual(startSpiralOffset, 0.0) && (crvInfo.Radius * startSpiralOffset) > 0.0)
                    {
                        /// The spiral is widening
                        /// 
                        LookupRates(useCant ? crvInfo.AppliedCant : crvInfo.Radius, wideningTable, useCant, ref dWidth, ref transLen, ref additionalSpiralLength,
                                    true /* isInside */);
                    }
                    else
                    {
                        /// The spiral is narrowing
                        /// 
                        LookupRates(useCant ? crvInfo.AppliedCant : crvInfo.Radius, wideningTable, useCant, ref dWidth, ref transLen, ref additionalSpiralLength,
                                    false /* isInside */);
                    }

                    double transitionOnSpiralLength1 = 0.0;
                    double transitionOnSpiralLength2 = 0.0;
                    double asl = 0.0;
                    /// 
                    /// Adjust the transition length
                    /// 
                    if (curveWidening.UseSpiralLengthForTransition)
                    {
                        asl = additionalSpiralLength;
                        // This is the length of the curve portion between the spirals. When the
                        // spiral length is used for the transition, the additional length is
                        // capped at half of it so the two extensions into the curve cannot cross.
                        // A curve from 100 to 160 with an additional length of 40 gives asl 30.
                        double localSpiralLength = crvInfo.EndCurve - crvInfo.StartCurve;
                        if (localSpiralLength < additionalSpiralLength * 2)
                        {
                            asl = localSpiralLength * 0.5;
                        }
                        // With the option on, each transition starts as the length of the existing
                        // spiral at that end, which is 0 where there is none.
                        transitionOnSpiralLength1 = crvInfo.StartCurve - crvInfo.StartSpiral;
                        transitionOnSpiralLength2 = crvInfo.EndSpiral - crvInfo.EndCurve;
                    }

                    // These flags record, per end, whether the spiral-plus-additional-length
                    // scheme applies. They are cleared below wherever the table's transition
                    // length has to be used instead.
                    bool bApplyAdditionalLength1 = curveWidening.UseSpiralLengthForTransition;
                    bool bApplyAdditionalLength2 = curveWidening.UseSpiralLengthForTransition;
                    // A zero transition means no spiral at this end or the option is off. The
                    // table's transition length is then used, and no additional length is applied.
                    if (ComparisonHelpers.DistancesNearEqual(transitionOnSpiralLength1, 0.0))
                    {
                        transitionOnSpiralLength1 = transLen;
                        bApplyAdditionalLength1 = false; /// Don't apply the additional spiral length if transition already gone to the curve mid-point
                    }
                    else
                    {
                        transitionOnSpiralLength1 += asl;
                    }

                    if (ComparisonHelpers.DistancesNearEqual(transitionOnSpiralLength2, 0.0))
                    {
                        transitionOnSpiralLength2 = transLen;
                        bApplyAdditionalLength2 = false; /// Don't apply the additional spiral length if transition already gone to the curve mid-point
                    }
                    else
                    {
                        transitionOnSpiralLength2 += asl;
                    }

                    /// Adjust the boundary between normal part and transition part             
                    /// 
                    if (!(bApplyAdditionalLength1))
                    {
                        // TransitionOnTangent is the fraction of the transition placed before the
                        // anchor station, which is the spiral start or, without a spiral, the
                        // curve start. For example, with no spiral, StartCurve 500, length 30 and
                        // fraction 0.5, StartSpiral moves to 485 and StartCurve to 515.
                        if (crvInfo.HasStartSpiral)
                        {
                            crvInfo.StartSpiral = crvInfo.StartSpiral - curveWidening.TransitionOnTangent * transitionOnSpiralLength1;
                        }
                        else
                        {
                            crvInfo.StartSpiral = crvInfo.StartCurve - curveWidening.TransitionOnTangent * transitionOnSpiralLength1;
                        }
                        crvInfo.StartCurve = crvInfo.StartSpiral + transitionOnSpiralLength1;
                    }
                    else
                    {
                        // The existing spiral grows by asl at both ends: a spiral from 400 to 450
                        // with asl 20 becomes 380 to 470.
                        crvInfo.StartSpiral -= asl;
                        crvInfo.StartCurve += asl;
                    }

                    ///
                    /// Adjust the boundary between normal part and transition part end              
                    /// 
                    if (!(bApplyAdditionalLength2))
                    {
                        if (crvInfo.HasEndSpiral)
                        {
                            // This mirrors the start. The TransitionOnTangent fraction of the
                            // transition reaches past the end anchor, and EndCurve then sits one
                            // full transition length before EndSpiral.
                            crvInfo.EndSpiral = crvInfo.EndSpiral + curveWidening.TransitionOnTangent * transitionOnSpiralLength2;
                        }
                        else
                        {
                            crvInfo.EndSpiral = crvInfo.EndCurve + curveWidening.TransitionOnTangent * transitionOnSpiralLength2;
                        }
                        crvInfo.EndCurve = crvInfo.EndSpiral - transitionOnSpiralLength2;
                    }
                    else
                    {
                        crvInfo.EndCurve -= asl;
                        crvInfo.EndSpiral += asl;
                    }

                    /// 
                    /// Add the first Point Control                    
                    /// 
                    if (prevCrvInfo == null)
                    {
                        /// Update 'Spiral Overlaps Curve Set'
                        /// 
                        prevCrvInfo = crvInfo.Copy();
                        // The first widened set is held back so its end can be trimmed against the
                        // next one. It is emitted at once only if it is also the last entry.
                        prevWidth = dWidth;

                        if (index == curveInfoArray.Count - 1)
                        {
                            /// Spiral - Curve - Spiral by itself
                            /// 
                            AddControls(curveWidening, objectSpace, prevWidth, prevCrvInfo, pointControlRules);
                        }
                    }
                    else
                    {
                        // Overlap between the previous set's end and this set's start is split
                        // evenly. A previous EndSpiral of 1020 and a current StartSpiral of 1000
                        // give a shrink of 10, so both meet at 1010. With
                        // ShiftMaxWideningPointsOntoCurves the full-width stations move by the
                        // same amount, so both transitions keep their length; otherwise the
                        // transitions shorten.
                        if (prevCrvInfo.EndSpiral > crvInfo.StartSpiral)
                        {
                            double shrink = 0.5 * (prevCrvInfo.EndSpiral - crvInfo.StartSpiral);
                            prevCrvInfo.EndSpiral -= shrink;
                            crvInfo.StartSpiral += shrink;

                            if (curveWidening.Overlap.Value == CurveWideningOverlap.ShiftMaxWideningPointsOntoCurves)
                            {
                                prevCrvInfo.EndCurve -= shrink;
                                crvInfo.StartCurve += shrink;
                            }
                        }

                        /// Main controls for the previous curve set
                        /// 
                        AddControls(curveWidening, objectSpace, prevWidth, prevCrvInfo, pointControlRules);

                        /// For the last curve, add point controls if there is any along the straight following the current curve set
                        /// 
                        if (index == curveInfoArray.Count - 1)
                        {
                            // The last set has no successor to trim against, so it is emitted
                            // right away with its own width.
                            if (crvInfo.HasEndSpiral)
                            {
                                AddControls(curveWidening, objectSpace, dWidth, crvInfo, pointControlRules);
                            }
                            else
                            {
                                AddControls(curveWidening, objectSpace, dWidth, crvInfo, pointControlRules);
                            }
                        }
                        else
                        {
                            /// Update 'Spiral Overlaps Curve Set'
                            /// 
                            prevCrvInfo = crvInfo.Copy();
                            // The width is stored with the held set because dWidth is recomputed
                            // for the next set before this one is emitted.
                            prevWidth = dWidth;
                        }
                    }
                }
                else if (index == curveInfoArray.Count - 1 && prevCrvInfo != null)
                {
                    // When the last entry cannot be widened, this is the final chance to emit the
                    // set still being held.
                    AddControls(curveWidening, objectSpace, prevWidth, prevCrvInfo, pointControlRules);
                }
            }
        }


        /// <summary>
        /// Emits up to three point controls for one set: the entry transition from StartSpiral to
        /// StartCurve, the full-width section from StartCurve to EndCurve, and the exit transition
        /// from EndCurve to EndSpiral. Each piece needs the named point in the templates at both of
        /// its stations and a non-empty span. Nothing is emitted when dWidth is near 0.
        /// </summary>
        private static void AddControls(CurveWidening curveWidening, IObjectTracker objectSpace, double dWidth, CurveSetInfo crvInfo, IList pointControlRules)
        {
            TemplatePointData templateDictionary = RDManager.Instance.GetTemplatePointData;            
            ObjectKey baseObjectKey = objectSpace.GetObjectKey(curveWidening.CorridorRule.TargetCorridor);            
            if (baseObjectKey != null)
            {
                string corrName = baseObjectKey.ToString();
            }
            if (!ComparisonHelpers.DistancesNearEqual(dWidth, 0.0))
            {
                double startSpiralOffset = 0;
                double startCurveOffset = 0;
                double endCurveOffset = 0;
                double endSpiralOffset = 0;
                double height = 0;

                bool bFoundStartSpiral = false;
                // Unwidened offsets of the point at the four boundary stations, each read from the
                // template dropped at that station.
                TemplateDrop tDrop = CorridorRuleHelpers.FindTemplateDrop(curveWidening.BaseCorridorRule, crvInfo.StartSpiral);
                if (tDrop != null)
                {
                    bFoundStartSpiral = TemplateHelpers.GetPointCoordinates(tDrop.Template.Value, curveWidening.PointName,
                                                                            ref startSpiralOffset, ref height);
                }

                bool bFoundStartCurve = false;
                tDrop = CorridorRuleHelpers.FindTemplateDrop(curveWidening.BaseCorridorRule, crvInfo.StartCurve);
                if (tDrop != null)
                {
                    bFoundStartCurve = TemplateHelpers.GetPointCoordinates(tDrop.Template.Value, curveWidening.PointName,
                                                                           ref startCurveOffset, ref height);
                }

                bool bFoundEndCurve = false;
                tDrop = CorridorRuleHelpers.FindTemplateDrop(curveWidening.BaseCorridorRule, crvInfo.EndCurve);
                if (tDrop != null)
                {
                    bFoundEndCurve = TemplateHelpers.GetPointCoordinates(tDrop.Template.Value, curveWidening.PointName,
                                                                         ref endCurveOffset, ref height);
                }

                bool bFoundEndSpiral = false;
                tDrop = CorridorRuleHelpers.FindTemplateDrop(curveWidening.BaseCorridorRule, crvInfo.EndSpiral);
                if (tDrop != null)
                {
                    bFoundEndSpiral = TemplateHelpers.GetPointCoordinates(tDrop.Template.Value, curveWidening.PointName,
                                                                          ref endSpiralOffset, ref height);
                }

                /// Create the point control in Dms for spiral-curve transition
                /// 
                if (!ComparisonHelpers.DistancesNearEqual(crvInfo.StartSpiral, crvInfo.StartCurve) && bFoundStartSpiral == true && bFoundStartCurve == true)
                {
                    DistanceDefinition distanceDefinition = CurveWideningHelpers.CreatePointControlDistanceDefinition(crvInfo.StartSpiral, crvInfo.StartCurve);

                    PointControl pointControl = null;
                    // Reuse consumes pointControlRules from the front. Across every AddControls
                    // call made from one AddPointControls pass, existing controls are handed out
                    // in list order before any new control is added.
                    if (pointControlRules.Count <= 0)
                    {
                        /// There is no PointControlRule for this distance definition before, add point control
                        /// 
                        pointControl = curveWidening.BaseCorridorRule.AddPointControl(distanceDefinition);
                    }
                    else
                    {
                        /// Reuse an existing PointControl (via PointControlRule) for this distance definition change
                        /// 
                        pointControl = (pointControlRules[0] as PointControlRule).TargetBaseCorridorElement as PointControl;
                        // A reused control is given the new station range, and its rule is removed
                        // so it cannot be handed out twice.
                        pointControl.SetDistanceDefinition(distanceDefinition);
                        pointControlRules.RemoveAt(0);
                    }

                    // Every piece gets the same settings from the widening; only its station range
                    // and offsets differ.
                    pointControl.CurveWidening = curveWidening;
                    pointControl.Enabled = curveWidening.Enabled;
                    pointControl.PlanElement = curveWidening.BaseCorridorRule.BaseHorizontal;
                    pointControl.PointName = curveWidening.PointName;
                    pointControl.ControlType = PointControlType.HVControlAlignment;
                    pointControl.Mode = new OptionEntry<PointControlMode>(PointControlMode.Horizontal);
                    pointControl.Priority = curveWidening.Priority;
                    // The entry transition runs from the unwidened offset at StartSpiral to the
                    // widened offset at StartCurve.
                    pointControl.HorizontalStartOffset = startSpiralOffset;
                    // Widening pushes the offset away from the centerline: with width 0.6, an
                    // offset of -3.6 becomes -4.2 and 3.6 becomes 4.2. A point at offset near 0
                    // has no side, so the sign of the Radius flipped in AddPointControls decides
                    // it, and a positive Radius subtracts the width.
                    if (ComparisonHelpers.DistancesNearEqual(startCurveOffset, 0.0))
                    {
                        pointControl.HorizontalStopOffset = crvInfo.Radius > 0.0 ? startCurveOffset - dWidth : startCurveOffset + dWidth;
                    }
                    else
                    {
                        pointControl.HorizontalStopOffset = startCurveOffset < 0.0 ? startCurveOffset - dWidth : startCurveOffset + dWidth;
                    }
                }

                /// Create the point control in Dms for curve segment
                /// 
                if (crvInfo.StartCurve < crvInfo.EndCurve && bFoundStartCurve == true && bFoundEndCurve == true)
                {
                    DistanceDefinition distanceDefinition = CurveWideningHelpers.CreatePointControlDistanceDefinition(crvInfo.StartCurve, crvInfo.EndCurve);

                    PointControl pointControl = null;
                    if (pointControlRules.Count <= 0)
                    {
                        /// There is no PointControlRule for this distance definition before, add point control
                        /// 
                        pointControl = curveWidening.BaseCorridorRule.AddPointControl(distanceDefinition);
                    }
                    else
                    {
                        /// Reuse an existing PointControl (via PointControlRule) for this distance definition change
                        /// 
                        pointControl = (pointControlRules[0] as PointControlRule).TargetBaseCorridorElement as PointControl;
                        pointControl.SetDistanceDefinition(distanceDefinition);
                        pointControlRules.RemoveAt(0);
                    }

                    pointControl.CurveWidening = curveWidening;
                    pointControl.Enabled = curveWidening.Enabled;
                    pointControl.PlanElement = curveWidening.BaseCorridorRule.BaseHorizontal;
                    pointControl.PointName = curveWidening.PointName;
                    pointControl.ControlType = PointControlType.HVControlAlignment;
                    pointControl.Mode = new OptionEntry<PointControlMode>(PointControlMode.Horizontal);
                    pointControl.Priority = curveWidening.Priority;
                    // When startCurveOffset is near 0, both ends take their side from Radius.
                    // Otherwise each end's own sign decides, so an endCurveOffset of exactly 0 is
                    // then widened by adding.
                    if (ComparisonHelpers.DistancesNearEqual(startCurveOffset, 0.0))
                    {
                        pointControl.HorizontalStartOffset = crvInfo.Radius > 0.0 ? startCurveOffset - dWidth : startCurveOffset + dWidth;
                        pointControl.HorizontalStopOffset = crvInfo.Radius > 0.0 ? endCurveOffset - dWidth : endCurveOffset + dWidth;
                    }
                    else
                    {
                        pointControl.HorizontalStartOffset = startCurveOffset < 0.0 ? startCurveOffset - dWidth : startCurveOffset + dWidth;
                        pointControl.HorizontalStopOffset = endCurveOffset < 0.0 ? endCurveOffset - dWidth : endCurveOffset + dWidth;
                    }
                }

                /// Create the point control in Dms for curve-spiral transition
                /// 
                if (!ComparisonHelpers.DistancesNearEqual(crvInfo.EndSpiral, crvInfo.EndCurve) && bFoundEndCurve == true && bFoundEndSpiral == true)
                {
                    DistanceDefinition distanceDefinition = CurveWideningHelpers.CreatePointControlDistanceDefinition(crvInfo.EndCurve, crvInfo.EndSpiral);

                    PointControl pointControl = null;
                    if (pointControlRules.Count <= 0)
                    {
                        /// There is no PointControlRule for this distance definition before, add point control
                        /// 
                        pointControl = curveWidening.BaseCorridorRule.AddPointControl(distanceDefinition);
                    }
                    else
                    {
                        /// Reuse an existing PointControl (via PointControlRule) for this distance definition change
                        /// 
                        pointControl = (pointControlRules[0] as PointControlRule).TargetBaseCorridorElement as PointControl;
                        pointControl.SetDistanceDefinition(distanceDefinition);
                        pointControlRules.RemoveAt(0);
                    }

                    pointControl.CurveWidening = curveWidening;
                    pointControl.Enabled = curveWidening.Enabled;
                    pointControl.PlanElement = curveWidening.BaseCorridorRule.BaseHorizontal;
                    pointControl.PointName = curveWidening.PointName;
                    pointControl.ControlType = PointControlType.HVControlAlignment;
                    pointControl.Mode = new OptionEntry<PointControlMode>(PointControlMode.Horizontal);
                    pointControl.Priority = curveWidening.Priority;
                    // The exit transition mirrors the entry: widened offset at EndCurve, unwidened
                    // offset at EndSpiral.
                    if (ComparisonHelpers.DistancesNearEqual(endCurveOffset, 0.0))
                    {
                        pointControl.HorizontalStartOffset = crvInfo.Radius > 0.0 ? endCurveOffset - dWidth : endCurveOffset + dWidth;
                    }
                    else
                    {
                        pointControl.HorizontalStartOffset = endCurveOffset < 0.0 ? endCurveOffset - dWidth : endCurveOffset + dWidth;
                    }
                    pointControl.HorizontalStopOffset = endSpiralOffset;
                }
            }
        }



        /// <summary>
        /// Gives every element a set id in UserData, starting at 1 and increasing along the array,
        /// and returns how many times the id advanced. An element joins the next one's set when a
        /// LineString is followed by a CircularArc, or an arc by a LineString. Otherwise
        /// Helpers.IsSameCurveSet decides, and the id advances when it returns false. For example,
        /// a LineString, an arc and a LineString get ids 1, 1, 1 through the two skips.
        /// </summary>
        private static int SetCurveSetIds(LinearElement[] subLinearElements)
        {
            int setCount = 0;

            if (subLinearElements != null)
            {
                for (int ii = 0; ii < subLinearElements.Length; ++ii)
                {
                    LinearElement linearElement = subLinearElements[ii];

                    /// Start the current curve set id        
                    /// 
                    linearElement.UserData = setCount + 1;

                    LinearElement next = null;
                    if (ii + 1 < subLinearElements.Length)
                    {
                        next = subLinearElements[ii + 1];
                    }

                    if (linearElement as LineString != null && next != null && next as CircularArc != null)
                    {
                        continue;  ///  Next loop will move onto the curve
                    }
                    if (linearElement as CircularArc != null && next != null && next as LineString != null)
                    {
                        continue;  ///  Next loop will move onto the spiral
                    }

                    if (!Helpers.IsSameCurveSet(linearElement, next))
                    {
                        ///  The next element is a new curve set                
                        setCount++;
                    }
                }
            }

            return setCount;
        }


        /// <summary>
        /// Finds the contiguous run of elements sharing eleIndex's id, returns its inclusive bounds
        /// in begin and end, and classifies it by counting arcs and spiral-like elements (Spiral or
        /// LineString). Other element types are not counted, so a run made only of them is NoCurve.
        /// One arc alone is SimpleCurve, one arc with up to two spirals is SpiralCurveSpiral, and
        /// two arcs with up to three spirals is SCSCS. A spiral without an arc, or three arcs, is
        /// UnSupported. A null or empty array returns UnSupported and leaves begin and end
        /// untouched.
        /// </summary>
        private static CurveSetType ExtractCurveSet(ref int begin, ref int end, LinearElement[] subLinearElements, int eleIndex)
        {
            if (subLinearElements != null && subLinearElements.Length > 0)
            {
                begin = GetFirstElementInCurveSet(subLinearElements, eleIndex);
                end = GetLastElementInCurveSet(subLinearElements, eleIndex);

                int curveCounter = 0;
                int spiralCounter = 0;

                for (int tempIndex = begin; tempIndex <= end; ++tempIndex)
                {
                    LinearElement linearElement = subLinearElements[tempIndex];
                    if (linearElement != null)
                    {
                        if (linearElement as CircularArc != null)  ++curveCounter;

                        if (linearElement as Spiral != null)  ++spiralCounter;
                        if (linearElement as LineString != null)  ++spiralCounter;
                    }
                }

                if (curveCounter == 0 && spiralCounter == 0)
                    return CurveSetType.NoCurve;
                else if (curveCounter == 1 && spiralCounter == 0)
                    return CurveSetType.SimpleCurve;
                else if (curveCounter == 1 && spiralCounter <= 2)
                    return CurveSetType.SpiralCurveSpiral;
                else if (curveCounter == 2 && (spiralCounter >= 0 && spiralCounter <= 3))
                    return CurveSetType.SCSCS;
                else
                    return CurveSetType.UnSupported;
            }

            return CurveSetType.UnSupported;
        }


        /// <summary>
        /// Walks backward while the previous element carries the same id. With ids 1, 2, 2, 2, 3
        /// and eleIndex 2 it returns 1. Only neighbouring elements count, and eleIndex must be a
        /// valid index.
        /// </summary>
        private static int GetFirstElementInCurveSet(LinearElement[] subLinearElements, int eleIndex)
        {
            int first = eleIndex;
            long curveSetId = subLinearElements[eleIndex].UserData;

            for (int ii = first - 1; ii >= 0; --ii)
            {
                if (subLinearElements[ii].UserData != curveSetId)
                {
                    break;
                }

                --first;
            }

            return first;
        }


        /// <summary>
        /// Forward counterpart: with ids 1, 2, 2, 2, 3 and eleIndex 2 it returns 3.
        /// </summary>
        private static int GetLastElementInCurveSet(LinearElement[] subLinearElements, int eleIndex)
        {
            int end = eleIndex;
            long curveSetId = subLinearElements[eleIndex].UserData;

            for (int ii = end + 1; ii < subLinearElements.Length; ++ii)
            {
                if (subLinearElements[ii].UserData != curveSetId)
                {
                    break;
                }

                ++end;
            }

            return end;
        }


        /// <summary>
        /// Station at which the given sub-element starts, measured along the whole complex by
        /// projecting its start point. An out-of-range index, a null element or a failed projection
        /// all return 0, which cannot be told apart from a real station 0.
        /// </summary>
        private static double GetElementStartStation(LinearComplex linearComplex, int index)
        {
            if (index < linearComplex.GetSubLinearElements().Length)
            {
                LinearElement pathElement = linearComplex.GetSubLinearElements()[index];
                if (pathElement != null)
                {
                    LinearElement cord = linearComplex;
                    DPoint3d pt = pathElement.StartPoint.Coordinates;
                    double station = 0.0;
                    double offset = 0.0;
                    if (CurveWideningHelpers.XYToStationOffset(ref station, ref offset, cord, pt) == true)
                    {
                        return station;
                    }
                }
            }

            return 0.0;
        }


        /// <summary>
        /// Same as GetElementStartStation but for the end point, and without a range check, so
        /// index must be valid.
        /// </summary>
        private static double GetElementEndStation(LinearComplex linearComplex, int index)
        {
            LinearElement pathElement = linearComplex.GetSubLinearElements()[index];
            if (pathElement != null)
            {
                LinearElement cord = linearComplex;
                DPoint3d pt = pathElement.EndPoint.Coordinates;
                double station = 0.0;
                double offset = 0.0;
                if (CurveWideningHelpers.XYToStationOffset(ref station, ref offset, cord, pt) == true)
                {
                    return station;
                }
            }

            return 0.0;
        }


        private static bool XYToStationOffset(ref double station, ref double offset, LinearElement linearElement, DPoint3d point)
        {
            /// point3d is ideal for spatial stuff, and to get cpp curve to project properly
            /// 
            if (null != linearElement)
            {
                // The point is projected perpendicular onto the element. DistanceAlong becomes the
                // station and Offset the sideways distance. On a null element or no projection the
                // method returns false and leaves both ref values as they were passed.
                LinearPoint linearPoint = linearElement.ProjectPointOnPerpendicular(point);
                if (null != linearPoint)
                {
                    station = linearPoint.DistanceAlong;
                    offset = linearPoint.Offset;

                    return true;
                }
            }

            return false;
        }


        /// <summary>
        /// Chooses one table row for the absolute radius or cant and copies its inside or outside
        /// columns into the ref values. Cant mode takes the first row, in file order, whose first
        /// column is at least the value, or else the last row: with rows 0.02, 0.04, 0.06, a cant
        /// of 0.035 picks 0.04 and 0.1 picks 0.06. Radius mode scans from the last row back and
        /// takes the first radius at most the value: with rows 100, 200, 400, a radius of 250 picks
        /// 200 and 50 finds none.
        /// </summary>
        private static void LookupRates(double radiusOrCant, IList wideningTable, bool useCant,
                                        ref double width, ref double transLen, ref double additionalSpiralLength, bool isInside)
        {
            // The sign is dropped here; the side is chosen separately through isInside.
            radiusOrCant = Math.Abs(radiusOrCant);

            WideningTableEntry wideningEntry = new WideningTableEntry();

            bool bFoundWideningRate = false;
            if (useCant == true)
            {
                for (int row = 0; !bFoundWideningRate && row < wideningTable.Count; ++row)
                {
                    wideningEntry = wideningTable[row] as WideningTableEntry;
                    // An empty table never enters this loop, so cant mode then falls to the
                    // not-found case.
                    if (radiusOrCant <= wideningEntry.Radius || ComparisonHelpers.DistancesNearEqual(radiusOrCant, wideningEntry.Radius) || row == wideningTable.Count - 1)
                    {
                        bFoundWideningRate = true;
                    }
                }
            }
            else
            {
                for (int row = wideningTable.Count - 1; !bFoundWideningRate && row >= 0; --row)
                {
                    wideningEntry = wideningTable[row] as WideningTableEntry;
                    if (radiusOrCant >= wideningEntry.Radius || ComparisonHelpers.DistancesNearEqual(radiusOrCant, wideningEntry.Radius))
                    {
                        bFoundWideningRate = true;
                    }
                }
            }

            if (bFoundWideningRate == true)
            {
                if (isInside == true)
                {
                    width = wideningEntry.InsideTransitionWidth;
                    transLen = wideningEntry.InsideTransitionLength;
                    additionalSpiralLength = wideningEntry.InsideAdditionalSpiralLength;

                }
                else
                {
                    width = wideningEntry.OutsideTransitionWidth;
                    transLen = wideningEntry.OutsideTransitionLength;
                    additionalSpiralLength = wideningEntry.OutsideAdditionalSpiralLength;
                }
            }
            else
            {
                // With no row found, width and transLen become 0, and a zero width makes
                // AddControls emit nothing. additionalSpiralLength keeps whatever the caller
                // passed in.
                width = 0.0;
                transLen = 0.0;
                /// Nothing found - No widening
                /// 
            }
        }

        private static DistanceDefinition CreatePointControlDistanceDefinition(double startDistance, double endDistance)
        {
            // Both ends are given directly as distances along the path, and both are also set with
            // GivenDistance below.
            DistanceAlongEntry startStation = new DistanceAlongEntry(startDistance, 4 /* station */);
            DistanceAlongEntry endStation = new DistanceAlongEntry(endDistance, 4 /* station */);

            DistanceDefinition distanceDefinition = new DistanceDefinition(startStation, endStation);
            distanceDefinition.SetDistanceByStartDistance(startStation, DistanceDefinitionMethod.GivenDistance);
            distanceDefinition.SetDistanceByEndDistance(endStation, DistanceDefinitionMethod.GivenDistance);

            return distanceDefinition;
        }

        /// Wrapper class for the rows of the widening table
        /// 
        private class WideningTableEntry
        {
            /// <summary>
            /// One row of the widening table, already scaled by the units ratio. In cant mode,
            /// Radius holds the row's cant.
            /// </summary>
            private double radius;
            private double insideTransitionWidth;
            private double insideTransitionLength;
            private double insideAdditionalSpiralLength;
            private double outsideTransitionWidth;
            private double outsideTransitionLength;
            private double outsideAdditionalSpiralLength;

            public double Radius
            {
                set { radius = value; }
                get { return radius; }
            }
            public double InsideTransitionWidth
            {
                set { insideTransitionWidth = value; }
                get { return insideTransitionWidth; }
            }
            public double InsideTransitionLength
            {
                set { insideTransitionLength = value; }
                get { return insideTransitionLength; }
            }
            public double InsideAdditionalSpiralLength
            {
                set { insideAdditionalSpiralLength = value; }
                get { return insideAdditionalSpiralLength; }
            }
            public double OutsideTransitionWidth
            {
                set { outsideTransitionWidth = value; }
                get { return outsideTransitionWidth; }
            }
            public double OutsideTransitionLength
            {
                set { outsideTransitionLength = value; }
                get { return outsideTransitionLength; }
            }
            public double OutsideAdditionalSpiralLength
            {
                set { outsideAdditionalSpiralLength = value; }
                get { return outsideAdditionalSpiralLength; }
            }
        }


        /// Wrapper class for the curve sets's info
        /// 
        private class CurveSetInfo
        {
            /// <summary>
            /// Stations here are distances along the plan geometry complex. As built by
            /// GetCurveInfo, the spiral stations equal the curve stations wherever there is no
            /// spiral. AddPointControls later moves all four to the transition boundaries. Radius
            /// is signed by turn direction and is negated once the widening has been looked up.
            /// </summary>
            private double radius;
            private bool hasStartSpiral;
            private bool hasEndSpiral;
            private double startSpiral;
            private double endSpiral;
            private double startCurve;
            private double endCurve;
            private double appliedCant;

            /// <summary>
            /// All fields are value types, so the copy shares nothing with the original.
            /// </summary>
            public CurveSetInfo Copy()
            {
                CurveSetInfo info = new CurveSetInfo();
                info.Radius = Radius;
                info.HasStartSpiral = HasStartSpiral;
                info.HasEndSpiral = HasEndSpiral;
                info.StartSpiral = StartSpiral;
                info.EndSpiral = EndSpiral;
                info.StartCurve = StartCurve;
                info.EndCurve = EndCurve;
                info.AppliedCant = AppliedCant;
                return info;
            }

            public double Radius
            {
                set { radius = value; }
                get { return radius; }
            }
            public bool HasStartSpiral
            {
                set { hasStartSpiral = value; }
                get { return hasStartSpiral; }
            }
            public bool HasEndSpiral
            {
                set { hasEndSpiral = value; }
                get { return hasEndSpiral; }
            }
            public double StartSpiral
            {
                set { startSpiral = value; }
                get { return startSpiral; }
            }
            public double EndSpiral
            {
                set { endSpiral = value; }
                get { return endSpiral; }
            }
            public double StartCurve
            {
                set { startCurve = value; }
                get { return startCurve; }
            }
            public double EndCurve
            {
                set { endCurve = value; }
                get { return endCurve; }
            }
            public double AppliedCant
            {
                set { appliedCant = value; }
                get { return appliedCant; }
            }
        }

        /// Kinds of curve sets found along the horizontal geometry
        /// 
        private enum CurveSetType
        {
            /// <summary>
            /// ExtractCurveSet returns only UnSupported, SimpleCurve, SpiralCurveSpiral, SCSCS and
            /// NoCurve. GetCurveInfo skips UnSupported and NoCurve and treats the other three the
            /// same way.
            /// </summary>
            UnSupported = 0,
            SimpleCurve = 1,
            SpiralCurveSpiral = 2,
            VerticalCurve = 3,
            SCSCS = 4,
            NoCurve = 5,
            FirstPI = 6,
            LastPI = 7,
        }

    }
}
