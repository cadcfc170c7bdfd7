using System;
using System.Collections.Generic;
using System.Xml;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    /// <summary>
    /// Class to hold curve information
    /// </summary>
    public class ArcInfo
    {
        /// <summary>
        /// Arc radius
        /// </summary>
        public double m_radius;
        /// <summary>
        /// Arc start Stationing
        /// </summary>
        public double m_dStartStn;
        /// <summary>
        /// Arc end stationing
        /// </summary>
        public double m_dStopStn;
    }


    /// <summary>
    /// General curve information used by the superelevation calculation
    /// </summary>
    public class GeneralCurveInformation
    {

        #region member variables

        /// <summary>
        /// General curve information
        /// </summary>
        public double m_dStartStn;
        /// <summary>
        /// General curve information
        /// </summary>
        public double m_dStopStn;
        /// <summary>
        /// Lane revolution start length from the beginning of the lane start table.
        /// </summary>
        public double m_dLaneStartTableLength;
        /// <summary>
        /// Lane revolution end length from the beginning of the lane end table.
        /// </summary>
        public double m_dLaneStopTableLength;
        /// <summary>
        /// Number of arcs
        /// </summary>
        public int m_nArcs;
        /// <summary>
        /// Left or right turn indicator -1 = left, 1 = right
        /// </summary>
        public int m_leftOrRight;
        /// <summary>
        /// The ID of the curve set
        /// </summary>
        public int m_curveSetID;
        /// <summary>
        /// List of maximum rates
        /// </summary>
        public List<double> m_dMaxSuperRates = new List<double>();
        /// <summary>
        /// List of start circular curve stations.
        /// </summary>
        public List<double> m_dStartCirStns = new List<double>();
        /// <summary>
        /// List of stop circular curve stations
        /// </summary>
        public List<double> m_dStopCirStns = new List<double>();
        /// <summary>
        /// Superelevation table name
        /// </summary>
        public string m_strTableName = "";

        #endregion

        #region constructors & destructor

        //constructor
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="curveInfo">Curve information</param>
        /// <param name="parent">Parent superelevation calculator</param>
        /// <param name="offset">Distance from the centerline for calculations</param>
        /// <param name="nLanesRot">Number of lanes rotated</param>
        /// <param name="dNormalCrown">The normal Cross-slope or "crown".</param>
        /// <param name="xmlCurveSet">Xml element and detail</param>
        /// <param name="xmlGlobalVariables">Xml element and detail</param>
        public GeneralCurveInformation(SuperElevationHelpers.CurveInfo curveInfo, SuperelevationCalculator parent,
            double offset, double nLanesRot, double dNormalCrown, XmlElement xmlCurveSet, XmlElement xmlGlobalVariables)
        {

            // Stations are kept in the calculator's working units instead of metric, from here on.
            this.m_dStartStn = parent.Units.ConvertFromMetric(curveInfo.StartDistance);
            this.m_dStopStn = parent.Units.ConvertFromMetric(curveInfo.StopDistance);

            this.m_nArcs = 0;

            string strDesignSpeed = "";
            //Retrieve all design speeds map.
            Dictionary<double, double> map = null;
            // The map goes from an arc start station to a design speed. Key −1 holds the default
            // speed.
            map = GeometricModel.GetDesignSpeeds.Invoke(parent.Rule.BaseHorizontal);
            foreach (ArcInfo nextArc in curveInfo.Arcs)
            {
                parent.LogWriter.CurrentElement = xmlGlobalVariables;
                // The Radius variable is set first, because ERate reads the global variables. The
                // radius is measured at the offset from the centerline.
                parent.AddUpdateGlobalVariable("Radius",
                    FormattingHelper.FormatDoubleForXml(parent.Units.ConvertFromMetric(nextArc.m_radius - offset)));
                // A design speed of "0" means it is looked up per arc in the map. If the map is
                // null, the speed string stays empty.
                if (parent.Rule.DesignSpeed == "0")
                {
                    if (map != null)
                    {
                        double defaultValue = 0.0;
                        if (map.ContainsKey(-1.0))
                        {
                            defaultValue = map[-1.0];
                        }
                        foreach (KeyValuePair<double, double> item in map)
                        {
                            // An entry with value 0 keeps the default speed instead of overriding
                            // it.
                            if (item.Key >= 0 && ComparisonHelpers.StationsNearEqual(item.Key, nextArc.m_dStartStn))
                            {
                                if (item.Value == 0)// Smart, set to default
                                    break;
                                defaultValue = item.Value;
                                break;
                            }
                        }
                        // N0 gives a whole number with group separators, such as 1,000 for 1000.
                        // That string is what ERate and later lookups receive.
                        strDesignSpeed = defaultValue.ToString("N0");
                    }   
                }
                else
                    strDesignSpeed = parent.Rule.DesignSpeed;
                parent.AddUpdateGlobalVariable("Speed", strDesignSpeed);


                parent.LogWriter.CurrentElement = xmlCurveSet;
                double dERate = parent.ERate(
                    parent.Units.ConvertFromMetric(nextArc.m_radius - offset), strDesignSpeed, parent.GlobalVariables);
                // When the rate equals the normal crown, −999 flags the arc as having no
                // transition.
                if (ComparisonHelpers.DistancesNearEqual(dERate, dNormalCrown))//E max = crown
                {
                    dERate = -999;//no transition
                }
                // A rate of 999 from ERate stands for reverse crown, meaning the normal crown with
                // its sign flipped.
                if (dERate == 999)
                {
                    dERate = -dNormalCrown;
                }


                this.m_dMaxSuperRates.Add(dERate);
                this.m_dStartCirStns.Add(parent.Units.ConvertFromMetric(nextArc.m_dStartStn));
                this.m_dStopCirStns.Add(parent.Units.ConvertFromMetric(nextArc.m_dStopStn));

                this.m_nArcs++;
            }

            // Arcs flagged −999 at the start and end are trimmed, but at least one arc always
            // remains. Arcs flagged −999 in the middle are kept.
            if (this.m_nArcs > 1)
            {
                //remove beginning arcs with E max = crown
                while (this.m_nArcs > 1 && this.m_dMaxSuperRates[0] == -999)
                {
                    this.m_dMaxSuperRates.RemoveAt(0);
                    this.m_dStartCirStns.RemoveAt(0);
                    this.m_dStopCirStns.RemoveAt(0);
                    this.m_nArcs--;
                }
                //remove ending arcs with E max = crown
                while (this.m_nArcs > 1 && this.m_dMaxSuperRates[m_nArcs - 1] == -999)
                {
                    this.m_dMaxSuperRates.RemoveAt(this.m_nArcs - 1);
                    this.m_dStartCirStns.RemoveAt(this.m_nArcs - 1);
                    this.m_dStopCirStns.RemoveAt(this.m_nArcs - 1);
                    this.m_nArcs--;
                }
            }

            if (this.m_nArcs > 0)
            {
                // MaxE has to be set before each ComputeTransitionLength call, because the
                // calculation reads it from the global variables.
                parent.AddUpdateGlobalVariable("MaxE", FormattingHelper.FormatDoubleForXml(this.m_dMaxSuperRates[0]));
                if (!parent.IsNormalCrownOrZeroCrossSlope(this.m_dMaxSuperRates[0]))
                {
                    this.m_dLaneStartTableLength = parent.ComputeTransitionLength(
                        this.m_dMaxSuperRates[0], strDesignSpeed, nLanesRot);
                }
                else
                {
                    this.m_dLaneStartTableLength = 0;
                }
                parent.AddUpdateGlobalVariable(
                    "MaxE", FormattingHelper.FormatDoubleForXml(this.m_dMaxSuperRates[this.m_nArcs - 1]));
                if (!parent.IsNormalCrownOrZeroCrossSlope(this.m_dMaxSuperRates[this.m_nArcs - 1]))
                {
                    // A single arc reuses the start length instead of computing it again.
                    this.m_dLaneStopTableLength = this.m_nArcs == 1 ? this.m_dLaneStartTableLength : parent.ComputeTransitionLength(
                        this.m_dMaxSuperRates[this.m_nArcs - 1], strDesignSpeed, nLanesRot);
                }
                else
                {
                    this.m_dLaneStopTableLength = 0;
                }
                
                // The turn direction comes only from the first radius: positive means right (1),
                // anything else means left (−1). With no radii, the value stays −1.
                this.m_leftOrRight = -1;
                foreach (double r in curveInfo.Radius)
                {
                    if (r > 0)
                    {
                        this.m_leftOrRight = 1;
                    }
                    break;
                }
            }
        }

        #endregion
    }


    /// <summary>
    /// Class SuperCurveInfo includes run-out, width, reverse crown, beginning and ending spiral distance, etc...
    /// </summary>
    public class SuperCurveInfo
    {
        #region member varis

        /// <summary>
        /// PercenLanes is the percentage of the total runoff distance
        /// that should be on the tangent.<br/>
        /// This value is set to 1.0 by default and
        /// can be changed via the PercentOnTangent global variable.
        /// </summary>
        public double m_dPercentOnTangent = 1;
        /// <summary>
        /// RotLanes is the number of lanes rotated.<br/>
        /// This value is used in calculations but can be changed via the
        /// RotLanes global variable.
        /// </summary>
        public double m_nRotLanes = 1.0;
        /// <summary>
        /// Lane Width and Number of Lanes
        /// </summary>
        public double m_dWidth;
        /// <summary>
        /// Bw is the Width in feet or meters from the baseline to the point being rotated.
        /// This is used by the default RdwayBCXS and RdwayBCXSSK BCXS functions.
        /// Normally this is the same as Width, but it is a separate variable in case it
        /// is desired to set the baseline on the inside edge of the lane while setting
        /// superelevation rates for the outside edge of the lane.
        /// </summary>
        public double m_dBw = 1.0;
        /// <summary>
        /// True if the spiral lengths are used as the transition lengths.
        /// </summary>
        public bool m_bUseSpiralLength = true;
        /// <summary>
        /// if true, the PercentLanes and TransOverTan values are relative to
        /// the entire transition, which includes both the Runout, if applicable,
        /// and the length of roadway in which the lane rotates.<br/>
        /// The default value is false which means those values are relative only to the
        /// length of roadway in which the lanes are rotated.
        /// </summary>
        public bool m_bPercentIsTotalOnTan;
        /// <summary>
        /// True if the transition lengths include the run-out lengths at the ends.
        /// </summary>
        public bool m_bTransitionLengthIsTotal;
        /// <summary>
        /// True if a fixed run-out length is used.
        /// </summary>
        public bool m_bUseRunoutLength;
        /// <summary>
        /// Superelevation Transition Left Spiral Length.
        /// </summary>
        public double m_dBeginSpiralLen;
        /// <summary>
        /// Superelevation Transition Right Spiral Length.
        /// </summary>
        public double m_dEndSpiralLen;
        /// <summary>
        /// Begin Superelevation Transition On Tangent.
        /// </summary>
        public double m_dBeginRunoff;
        /// <summary>
        /// End Superelevation Transition On Tangent.
        /// </summary>
        public double m_dEndRunoff;
        /// <summary>
        /// Superelevation Transition Left On Tangent Stations.
        /// If spiral lengths are given, dBegRo is the distance the
        /// transition extends beyond the beginning of the spiral.<br/>
        /// If dBegRo is 0 then the transition begins at the beginning of the spiral.    
        /// </summary>
        public double m_dBeginRunoffStn;
        /// <summary>
        /// End Superelevation Transition On Tangent Stations.
        /// If spiral length data is given, dEndRo is the distance the
        /// transition extends beyond the end of the spiral.<br/>
        /// If dEndRo is 0 then the transition ends at the end of the spiral.
        /// </summary>
        public double m_dEndRunoffStn;
        /// <summary>
        /// Begin Superelevation Adjust.
        /// This value is 0 when the beginning of the transition is on the tangent.
        /// dAdjustextends the transition past the curve beginning stationing
        /// when not all of
        /// the transition is on the tangent (PercentLanes<1).
        /// </summary>
        public double m_dBeginSuperAdj;
        /// <summary>
        /// End Superelevation Adjust.
        /// This value is 0 when the end of the transition is on the tangent.
        /// dAdjust extends the transition past the curve end
        /// stationing when not all of the transition is on the tangent (PercentLanes<1)
        /// </summary>
        public double m_dEndSuperAdj;
        /// <summary>
        /// Default case runoffs with reverse crown having a different cross slope from the normal crown.
        /// </summary>
        public double m_dReverseCrown;
        /// <summary>
        /// Run-out distance at the beginning
        /// </summary>
        public double m_dBeginRunout;
        /// <summary>
        /// Run-out distance at the end
        /// </summary>
        public double m_dEndRunout;
        /// <summary>
        /// General curve infomation
        /// </summary>
        public GeneralCurveInformation m_generalInfo;

        #endregion

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="curveInfo">input curve information</param>
        /// <param name="parent">superelevation calculator object</param>
        /// <param name="offset">distance from the centerline</param>
        /// <param name="nLanesRot">lanes to be rotated</param>
        /// <param name="normalCrown">normal cross slope</param>
        /// <param name="xmlCurveSet">XML element</param>
        /// <param name="xmlGlobalVariables">Xml element</param>
        public SuperCurveInfo(SuperElevationHelpers.CurveInfo curveInfo, SuperelevationCalculator parent, double offset,
            double nLanesRot, double normalCrown, XmlElement xmlCurveSet, XmlElement xmlGlobalVariables)
        {
            parent.LogWriter.CurrentElement = xmlGlobalVariables;
            if (parent.TransitionOptions != null)
            {
                this.m_bUseSpiralLength = parent.TransitionOptions.UseSpiralLength;
                // Values above 1.0 are read as percentages, so 60 becomes 0.6. Values of 1.0 or
                // below are read as fractions.
                if (parent.TransitionOptions.PercentTransitionOnTangent > 1.0)
                {
                    this.m_dPercentOnTangent = parent.TransitionOptions.PercentTransitionOnTangent * 0.01;
                }
                else
                {
                    this.m_dPercentOnTangent = parent.TransitionOptions.PercentTransitionOnTangent;
                }
                this.m_bTransitionLengthIsTotal = parent.TransitionOptions.LengthsAreTotalTransition;
                parent.AddUpdateGlobalVariable("UseSpiralLength", this.m_bUseSpiralLength ? "true" : "false");
                parent.AddUpdateGlobalVariable("PercentOnTangent",
                    FormattingHelper.FormatDoubleForXml(this.m_dPercentOnTangent));
                parent.AddUpdateGlobalVariable("LengthsAreTotalTransition", 
                    this.m_bTransitionLengthIsTotal ? "true" : "false");
            }
            if (parent.RunoutOptions != null)
            {
                this.m_bUseRunoutLength = parent.RunoutOptions.IsFixedLength;
                parent.AddUpdateGlobalVariable("UseRunoutLength", this.m_bUseRunoutLength ? "true" : "false");
            }
            this.m_nRotLanes = nLanesRot;
            double dStart = 0;
            double dStop = 0;
            
            // Built after the options above, because it needs the global variables they set.
            this.m_generalInfo =
                new GeneralCurveInformation(curveInfo, parent, offset, nLanesRot, normalCrown, xmlCurveSet, xmlGlobalVariables);
            // With no arcs, every runoff value stays 0.
            if (this.m_generalInfo.m_nArcs > 0)
            {
                //super runoff accounts for spiral lengths
                dStart = this.m_generalInfo.m_dLaneStartTableLength;
                dStop = this.m_generalInfo.m_dLaneStopTableLength;
                this.m_dBeginSpiralLen = parent.Units.ConvertFromMetric(curveInfo.StartSpiralLength);
                this.m_dEndSpiralLen = parent.Units.ConvertFromMetric(curveInfo.StopSpiralLength);
                if (parent.RunoutOptions != null && parent.RunoutOptions.IsFixedLength)
                {
                    this.m_dBeginRunout = parent.RunoutOptions.Length;
                    this.m_dEndRunout = parent.RunoutOptions.Length;
                }
                else
                {
                    this.m_dBeginRunout = 0;
                    this.m_dEndRunout = 0;
                }

                // When spiral lengths are used, the transition follows the spiral and starts at
                // the curve start, not at the first circular arc.
                if (this.m_dBeginSpiralLen > 0 && this.m_bUseSpiralLength)
                {
                    if (this.m_bTransitionLengthIsTotal)
                    {
                        this.m_dBeginRunoffStn =
                            this.m_generalInfo.m_dStartStn + this.m_dBeginRunout;
                        // A total transition includes the runout. For example, a 60 spiral with a
                        // 10 runout starts at start + 10 and leaves 50 of runoff.
                        this.m_dBeginRunoff = this.m_dBeginSpiralLen - this.m_dBeginRunout;
                    }
                    else
                    {
                        this.m_dBeginRunoffStn =
                            this.m_generalInfo.m_dStartStn;
                        this.m_dBeginRunoff = this.m_dBeginSpiralLen;
                    }
                }
                else
                {
                    // With a spiral that is not used for length, the whole transition goes on the
                    // tangent, and the percentage option is ignored.
                    double dPerLanes = this.m_dBeginSpiralLen > 0.0 ? 1.0 : this.m_dPercentOnTangent;

                    if (this.m_bTransitionLengthIsTotal)
                    {
                        double dTransOverTan = dStart - this.m_dBeginRunout;

                        double dReverseCrown;
                        double dCross = this.m_generalInfo.m_dMaxSuperRates[0];
                        if (!ComparisonHelpers.SlopesNearEqual(dCross, normalCrown))
                        {
                            if ((dCross * normalCrown) < 0)
                            {
                                // The signs differ, so the length is split in proportion to the
                                // share of the slope change from 0 to dCross. For example, dCross
                                // 0.06 and crown −0.02 give 0.75 of dTransOverTan.
                                dReverseCrown = dTransOverTan * (dCross / (dCross - normalCrown));
                            }
                            else
                            {
                                if (!ComparisonHelpers.SlopesNearEqual(0, dCross + normalCrown))
                                {
                                    // With the same sign, the ratio has dCross + crown as its
                                    // divisor, and that sum is checked for zero just above.
                                    dReverseCrown = dTransOverTan * (dCross / (dCross + normalCrown));
                                }
                                else
                                {
                                    //dCross = -dNormalCrown, which does not create a roadway with a cross slope.
                                    //Since the roadway would have no cross slope the reverse crown distance should be zero.
                                    dReverseCrown = 0;
                                }
                            }
                        }
                        else
                        {
                            dReverseCrown = 0;
                        }

                        double dLength =
                            this.m_generalInfo.m_dStopCirStns[0] - this.m_generalInfo.m_dStartCirStns[0];
                        // The part of the transition that runs into the arc is capped at half the
                        // arc length, so the start and end transitions cannot overlap inside the
                        // arc. For example, arc 40, dReverseCrown 60 and dPerLanes 0.4 give 36 >
                        // 20, so dPerLanes becomes 1 − 20/60.
                        if (dReverseCrown * (1.0 - dPerLanes) > dLength * 0.5)
                        {
                            dPerLanes = 1.0 - (dLength * 0.5 / dReverseCrown);
                        }

                        this.m_dBeginRunoffStn =
                            this.m_generalInfo.m_dStartCirStns[0] - dReverseCrown * dPerLanes;
                        this.m_dBeginRunoff = dReverseCrown;

                        // Extends the transition into the arc by the crown-to-rate share of the
                        // part not on the tangent. If dCross is 0, the adjust is 0.
                        this.m_dBeginSuperAdj = dCross == 0.0 ? 0.0 : dReverseCrown * Math.Abs(normalCrown / dCross) * (1.0 - dPerLanes);
                    }
                    else
                    {
                        // Without total lengths, the table length is all runoff, and dPerLanes of
                        // it lies on the tangent ahead of the first arc.
                        this.m_dBeginRunoffStn =
                            this.m_generalInfo.m_dStartCirStns[0] - dStart * dPerLanes;
                        this.m_dBeginRunoff = dStart;
                    }

                }

                // The end is handled like the start but mirrored: it is measured back from the
                // curve stop and forward from the last arc's end.
                if (this.m_dEndSpiralLen > 0 && this.m_bUseSpiralLength)
                {
                    if (this.m_bTransitionLengthIsTotal)
                    {
                        this.m_dEndRunoffStn =
                            this.m_generalInfo.m_dStopStn - this.m_dEndRunout;
                        this.m_dEndRunoff = this.m_dEndSpiralLen - this.m_dEndRunout;
                    }
                    else
                    {
                        this.m_dEndRunoffStn =
                            this.m_generalInfo.m_dStopStn;
                        this.m_dEndRunoff = this.m_dEndSpiralLen;
                    }
                }
                else
                {
                    double dPerLanes = (this.m_dEndSpiralLen > 0) ? 1.0 : this.m_dPercentOnTangent;
                    if (this.m_bTransitionLengthIsTotal)
                    {
                        double dTransOverTan = dStop - this.m_dEndRunout;

                        double dReverseCrown;
                        double dCross = this.m_generalInfo.m_dMaxSuperRates[this.m_generalInfo.m_nArcs - 1];
                        if (!ComparisonHelpers.SlopesNearEqual(dCross, normalCrown))
                        {
                            if ((dCross * normalCrown) < 0.0)
                            {
                                dReverseCrown = dTransOverTan * (dCross / (dCross - normalCrown));
                            }
                            else
                            {
                                if (!ComparisonHelpers.SlopesNearEqual(0.0, dCross + normalCrown))
                                {
                                    dReverseCrown = dTransOverTan * (dCross / (dCross + normalCrown));
                                }
                                else
                                {
                                    //dCross = -dNormalCrown, which does not create a roadway with a cross slope.
                                    //Since the roadway would have no cross slope the reverse crown distance should be zero.
                                    dReverseCrown = 0.0;
                                }
                            }
                        }
                        else
                        {
                            dReverseCrown = 0.0;
                        }

                        double dLength =
                            this.m_generalInfo.m_dStopCirStns[this.m_generalInfo.m_nArcs - 1] -
                            this.m_generalInfo.m_dStartCirStns[this.m_generalInfo.m_nArcs - 1];
                        // The same half-arc cap as at the start, here applied to the last arc.
                        if (dReverseCrown * (1.0 - dPerLanes) > dLength * 0.5)
                        {
                            dPerLanes = 1.0 - (dLength * 0.5 / dReverseCrown);
                        }

                        this.m_dEndRunoffStn =
                            this.m_generalInfo.m_dStopCirStns[this.m_generalInfo.m_nArcs - 1] + dReverseCrown * dPerLanes;
                        this.m_dEndRunoff = dReverseCrown;

                        this.m_dEndSuperAdj = dCross == 0.0 ? 0.0 : dReverseCrown * Math.Abs(normalCrown / dCross) * (1.0 - dPerLanes);
                    }
                    else
                    {
                        this.m_dEndRunoffStn =
                            this.m_generalInfo.m_dStopCirStns[this.m_generalInfo.m_nArcs - 1] + dStop * dPerLanes;
                        this.m_dEndRunoff = dStop;
                    }

                }
            }
        }

    }
}
