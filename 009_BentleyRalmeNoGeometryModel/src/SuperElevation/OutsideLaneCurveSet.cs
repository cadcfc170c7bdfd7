/*
 * TransitionDataHolder is one superelevation transition point, holding a station, an e-rate, a
 * point type, a customized flag, an overlap adjustment, and the id of its curve set.
 * OutsideLaneCurveSet gathers the eight key points of one curve, from normal crown through full
 * super and back to end normal crown. The constructor creates all eight key points tagged with the
 * same curve-set id. CreateTransitions then lists the non-null ones in that fixed order as
 * CalculatedTransitions. Intermediate full-super points and custom stations are kept in separate
 * lists and never enter CalculatedTransitions.
 */
using System.Collections.Generic;
using System.Xml;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.DgnPlatformNET;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.Geometry.ScalableMesh;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Objects.GraphicalFilters;
using Bentley.RalmeNo.Objects.RoadSection;
using Bentley.RalmeNo.Objects.CadSystem;
using Bentley.RalmeNo.GeometryModel.Uniformat;
using Bentley.RalmeNo.DomainModel;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;

using Bentley.RalmeNo.Objects.GeometricModel;
using Bentley.RalmeNo.DomainModel.Superelevation;
using Bentley.RalmeNo.Model.Serialization.Xml;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    public class TransitionDataHolder
    {
        public TransitionDataHolder() { }

        public int CurveSetID { get { return m_curveSetID; } set { m_curveSetID = value; } }
        /// <summary>
        /// SetCoordinates and GetCoordinates read and write the same two fields as the Station and
        /// ERate properties.
        /// </summary>
        public void SetCoordinates(double station, double eRate) { m_station = station; m_eRate = eRate; }
        public void GetCoordinates(out double station, out double eRate) { station = m_station; eRate = m_eRate; }
        public double Station { get { return m_station; } set { m_station = value; } }
        public double ERate { get { return m_eRate; } set { m_eRate = value; } }
        public RDSuperPointType SuperType { get { return m_type; } set { m_type = value; } }
        public bool IsCustomized { get { return m_customized; } set { m_customized = value; } }
        public SuperElevationOverlapAdjustmentType OverlapAdjustmentType { get { return m_overlapAdjustmentType; } set { m_overlapAdjustmentType = value; } }

        /// <summary>
        /// Stays -1 until a curve set assigns its id; every holder built by OutsideLaneCurveSet
        /// gets that set's id.
        /// </summary>
        private int m_curveSetID = -1;
        /// <summary>
        /// Every new holder starts as NormalCrown whatever key point it fills, since the curve
        /// set's constructor does not set types.
        /// </summary>
        private RDSuperPointType m_type = RDSuperPointType.NormalCrown;
        private double m_station;
        private double m_eRate;
        private bool m_customized;
        private SuperElevationOverlapAdjustmentType m_overlapAdjustmentType;
    }

    internal class OutsideLaneCurveSet
    {
        public OutsideLaneCurveSet(SuperCurveInfo superCurveI)
        {
            superCurveInfo = superCurveI;
            // The id is one more than the curve info's own id, e.g. a m_generalInfo.m_curveSetID
            // of 0 gives 1, and all eight key points carry this shifted value.
            m_curveSetID = superCurveI.m_generalInfo.m_curveSetID + 1;
            
            m_transitions.Clear();

            pNormalCrown = new TransitionDataHolder();
            pNormalCrown.CurveSetID = m_curveSetID;
            pZeroSlope = new TransitionDataHolder();
            pZeroSlope.CurveSetID = m_curveSetID;
            pReverseCrown = new TransitionDataHolder();
            pReverseCrown.CurveSetID = m_curveSetID;
            pFullSuper = new TransitionDataHolder();
            pFullSuper.CurveSetID = m_curveSetID;
            pEndFullSuper = new TransitionDataHolder();
            pEndFullSuper.CurveSetID = m_curveSetID;
            pEndReverseCrown = new TransitionDataHolder();
            pEndReverseCrown.CurveSetID = m_curveSetID;
            pEndZeroSlope = new TransitionDataHolder();
            pEndZeroSlope.CurveSetID = m_curveSetID;
            pEndNormalCrown = new TransitionDataHolder();
            pEndNormalCrown.CurveSetID = m_curveSetID;
            
            // Starts empty; customStations, by contrast, is never created here and stays null
            // until assigned.
            pIntermediateFS = new List<TransitionDataHolder>();
        }

        /// <summary>
        /// Holds references, not copies, so later edits to a listed holder show through. Replacing
        /// a key-point field or setting it to null takes effect only after this is called again.
        /// </summary>
        public void CreateTransitions() 
        {
            // Clearing first makes repeated calls rebuild the list rather than append the key
            // points a second time.
            m_transitions.Clear();
    
            if (pNormalCrown != null) { m_transitions.Add(pNormalCrown); }
            if (pZeroSlope != null) { m_transitions.Add(pZeroSlope); }
            if (pReverseCrown != null) { m_transitions.Add(pReverseCrown); }
            if (pFullSuper != null) { m_transitions.Add(pFullSuper); }
            if (pEndFullSuper != null) { m_transitions.Add(pEndFullSuper); }
            if (pEndReverseCrown != null) { m_transitions.Add(pEndReverseCrown); }
            if (pEndZeroSlope != null) { m_transitions.Add(pEndZeroSlope); }
            if (pEndNormalCrown != null) { m_transitions.Add(pEndNormalCrown); }
        }

        public SuperCurveInfo Curve
        {
            get { return superCurveInfo; }
        }
        public List<TransitionDataHolder> CalculatedTransitions { get { return m_transitions; } }

        private int m_curveSetID;

        public XmlElement m_xmlCurveSetLoggerElement;

        public TransitionDataHolder pNormalCrown;

        public TransitionDataHolder pZeroSlope;

        public TransitionDataHolder pReverseCrown;

        public TransitionDataHolder pFullSuper;

        public TransitionDataHolder pEndFullSuper;

        public TransitionDataHolder pEndReverseCrown;

        public TransitionDataHolder pEndZeroSlope;

        public TransitionDataHolder pEndNormalCrown;

        public List<TransitionDataHolder> pIntermediateFS;

        public SuperElevationNamedEntity superelevation;

        public OptionEntry<PivotEdgeType> pivotEdge; //This is the "anchor" point around which the lane is rotated

        public double dNormalCrown;
        /// <summary>
        /// Starts at 1.0, while dNormalCrown and both run-off lengths start at 0.0 until set.
        /// </summary>
        public double dFlip = 1.0;
        public SuperCurveInfo superCurveInfo;

        public List<TransitionDataHolder> customStations;

        public double dInRunOffLength;
        public double dOutRunOffLength;

        List<TransitionDataHolder> m_transitions = new List<TransitionDataHolder>();
    };
}
