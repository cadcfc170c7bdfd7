using Bentley.GeometryNET.Structs;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.EC.Persistence;
using Bentley.EC.Persistence.Query;


namespace Bentley.RalmeNo.GeometryModel {
    /// <summary>
    /// Holds how each end of an arc is defined. Each end has a method and either an entry or an
    /// element, and the accessors below read whichever of these matches the method.
    /// </summary>
    public class ArcDefinition
    {
        /// <summary> Create a ArcDefinition instance for use by ArcRule, CCSCSpiralRule, etc. </summary>
        public ArcDefinition() { }

        /// <summary> Create a ArcDefinition instance for use by ArcRule, CCSCSpiralRule, etc. </summary>
        /// <param name="startDirection">Start direction </param>
        /// <param name="endDirection">End direction </param>
        public ArcDefinition(DirectionEntry startDirection, DirectionEntry endDirection)
        {
            // Both ends are defined by direction; the end entry is read back through EndDirection.
            m_startMethod = m_endMethod = ArcDefinitionMethod.Direction;
            m_startDirectionEntry = startDirection;
            m_endDirectionEntry = endDirection;
        }

        /// <summary> Create a ArcDefinition instance for use by ArcRule, CCSCSpiralRule, etc. </summary>
        /// <param name="startDirection">Start direction </param>
        /// <param name="sweepAngle">Sweep angle </param>
        public ArcDefinition(DirectionEntry startDirection, AngleEntry sweepAngle)
        {
            m_startMethod = ArcDefinitionMethod.Direction;
            m_startDirectionEntry = startDirection;
            m_endMethod = ArcDefinitionMethod.SweepAngle;
            // The sweep angle is kept in the shared end-entry field, so EndDirection returns null
            // and SweepAngle returns this value.
            m_endDirectionEntry = sweepAngle;
        }

        /// <summary> Create a ArcDefinition instance for use by ArcRule, CCSCSpiralRule, etc. </summary>
        /// <param name="startPoint">Start point </param>
        /// <param name="endPoint">End point </param>
        public ArcDefinition(PointEntry startPoint, PointEntry endPoint)
        {
            m_startMethod = ArcDefinitionMethod.Point;
            // Start and end points share the direction-entry fields; StartPoint and EndPoint cast
            // them back to points.
            m_startDirectionEntry = startPoint;
            m_endMethod = ArcDefinitionMethod.Point;
            m_endDirectionEntry = endPoint;
        }

        /// <summary> Create a ArcDefinition instance for use by ArcRule, CCSCSpiralRule, etc. </summary>
        /// <param name="startMethod">Method of start definition</param>
        /// <param name="startElement">Element of start definition</param>
        /// <param name="endMethod">Method of end definition</param>
        /// <param name="endElement">Element of end definition</param>
        public ArcDefinition(ArcDefinitionMethod startMethod, LinearEntity2d startElement, 
            ArcDefinitionMethod endMethod, LinearEntity2d endElement)
        {
            // Only the elements are set here, so the entry fields stay null; StartPoint,
            // EndDirection and similar accessors return null.
            m_startMethod = startMethod;
            m_startElement = startElement;
            m_endMethod = endMethod;
            m_endElement = endElement;
        }

        /// <summary> Create a ArcDefinition instance for use by ArcRule, CCSCSpiralRule, etc. </summary>
        /// <param name="startMethod">Method of start definition</param>
        /// <param name="startElement">Element of start definition</param>
        /// <param name="endPoint">End point </param>
        public ArcDefinition(ArcDefinitionMethod startMethod, LinearEntity2d startElement, PointEntry endPoint)
        {
            m_startMethod = startMethod;
            m_startElement = startElement;
            m_endMethod = ArcDefinitionMethod.Point;
            m_endDirectionEntry = endPoint;
        }

        /// <summary> Create a ArcDefinition instance for use by ArcRule, CCSCSpiralRule, etc. </summary>
        /// <param name="startMethod">Method of start definition</param>
        /// <param name="startElement">Element of start definition</param>
        /// <param name="endDirection">End direction </param>
        public ArcDefinition(ArcDefinitionMethod startMethod, LinearEntity2d startElement, AngleEntry endDirection)
        {
            m_startMethod = startMethod;
            m_startElement = startElement;
            m_endMethod = ArcDefinitionMethod.SweepAngle;
            m_endDirectionEntry = endDirection;
        }

        /// <summary> Create a ArcDefinition instance for use by ArcRule, CCSCSpiralRule, etc. </summary>
        /// <param name="startPoint">Start point </param>
        /// <param name="endMethod">Method of end definition</param>
        /// <param name="endElement">Element of end definition</param>
        public ArcDefinition(PointEntry startPoint, ArcDefinitionMethod endMethod, LinearEntity2d endElement)
        {
            // The end is defined by an element, so EndDirectionEntry stays null.
            m_endMethod = endMethod;
            m_endElement = endElement;
            m_startMethod = ArcDefinitionMethod.Point;
            m_startDirectionEntry = startPoint;
        }

        //
        //-------------------------Entries-----------------------
        //

        private Entry m_startDirectionEntry;
        /// <summary>
        /// One field serves the point, direction, angle and length forms. The typed accessors use
        /// "as", so a getter of the wrong type returns null instead of throwing.
        /// </summary>
        private Entry m_endDirectionEntry;
        private LinearEntity2d m_startElement;
        private LinearEntity2d m_endElement;
        /// <summary>
        /// The default is Direction, so the parameterless constructor reports Direction for both
        /// ends even though no entries are set.
        /// </summary>
        private ArcDefinitionMethod m_startMethod = ArcDefinitionMethod.Direction;
        private ArcDefinitionMethod m_endMethod = ArcDefinitionMethod.Direction;

        //
        //-------------------------Entries-----------------------
        //

        /// <summary>
        /// Gets the starting direction method for the arc.
        /// </summary>
        public ArcDefinitionMethod StartDirectionMethod { get { return m_startMethod; } }

        /// <summary>
        /// Gets the starting direction entry for the arc.
        /// </summary>
        internal Entry StartDirectionEntry { get { return m_startDirectionEntry; } }

        /// <summary>
        /// Gets the starting direction for the arc.
        /// </summary>
        internal DirectionEntry StartDirection { get { return m_startDirectionEntry as DirectionEntry; } }

        /// <summary>
        /// Gets the start point of the arc.
        /// </summary>
        internal PointEntry StartPoint { get { return m_startDirectionEntry as PointEntry; } }

        /// <summary>
        /// Gets the start element of the arc.
        /// </summary>
        internal LinearEntity2d StartElement { get { return m_startElement; } }

        /// <summary>
        /// Gets the end element of the arc.
        /// </summary>
        internal LinearEntity2d EndElement { get { return m_endElement; } }

        /// <summary>
        /// Gets the ending direction method of the arc.
        /// </summary>
        public ArcDefinitionMethod EndDirectionMethod { get { return m_endMethod; } }

        /// <summary>
        /// Gets the ending direction entry of the arc.
        /// </summary>
        internal Entry EndDirectionEntry { get { return m_endDirectionEntry; } }

        /// <summary>
        /// Gets the ending direction of the arc.
        /// </summary>
        internal DirectionEntry EndDirection { get { return m_endDirectionEntry as DirectionEntry; } }

        /// <summary>
        /// Gets the end point of the arc.
        /// </summary>
        internal PointEntry EndPoint { get { return m_endDirectionEntry as PointEntry; } }

        /// <summary>
        /// Gets the sweep angle of the arc.
        /// </summary>
        internal AngleEntry SweepAngle { get { return m_endDirectionEntry as AngleEntry; } }

        /// <summary>
        /// Gets the length of the arc.
        /// </summary>
        internal DistanceEntry Length { get { return m_endDirectionEntry as DistanceEntry; } }


        /// <summary> Sets the starting direction of the arc. </summary>
        public void SetStartDirectionByDirection(DirectionEntry direction)
        {
            m_startMethod = ArcDefinitionMethod.Direction;
            m_startDirectionEntry = direction;
        }

        /// <summary> Set the start point of the ArcDefinition </summary>
        /// <param name="point">The Start 2D point</param>
        public void SetStartDirectionByPoint(PointEntry point)
        {
            // A setter changes only its own field and method; an element set earlier stays in
            // place but is no longer the active one.
            m_startDirectionEntry = point;
            m_startMethod = ArcDefinitionMethod.Point;
        }

        /// <summary>
        /// Sets the ending direction of the arc.
        /// </summary>
        public void SetEndDirectionByDirection(DirectionEntry direction)
        {
            m_endDirectionEntry = direction;
            m_endMethod = ArcDefinitionMethod.Direction;
        }

        /// <summary>
        /// Sets the ending direction of the arc.
        /// </summary>
        public void SetEndDirectionByPoint(PointEntry point)
        {
            m_endDirectionEntry = point;
            m_endMethod = ArcDefinitionMethod.Point;
        }

        /// <summary>
        /// Sets the ending direction of the arc.
        /// </summary>
        public void SetEndDirectionBySweep(AngleEntry sweepAngle)
        {
            m_endDirectionEntry = sweepAngle;
            m_endMethod = ArcDefinitionMethod.SweepAngle;
        }

        /// <summary>
        /// Sets the ending direction of the arc.
        /// </summary>
        public void SetEndDirectionByLength(DistanceEntry length)
        {
            m_endDirectionEntry = length;
            m_endMethod = ArcDefinitionMethod.Length;
        }

        /// <summary>
        /// Sets the Starting direction of the arc to be tangent to an Element.
        /// </summary>
        public void SetStartDirectionByElementTangency(LinearEntity2d element)
        {
            // The start entry is left unchanged, so StartDirectionEntry may still hold an earlier
            // value even though the method is now TangencyPoint.
            m_startMethod = ArcDefinitionMethod.TangencyPoint;
            m_startElement = element;
        }

        /// <summary>
        /// Sets the ending direction of the arc to be tangent to an Element.
        /// </summary>
        public void SetEndDirectionByElementTangency(LinearEntity2d element)
        {
            m_endMethod = ArcDefinitionMethod.TangencyPoint;
            m_endElement = element;
        }

        /// <summary>
        /// Sets the Starting direction of the arc to be perpendicular to an Element.
        /// </summary>
        public void SetStartDirectionByElementPerpendicular(LinearEntity2d element)
        {
            // The start entry is not cleared here either; only m_startElement applies under
            // PerpendicularPoint.
            m_startMethod = ArcDefinitionMethod.PerpendicularPoint;
            m_startElement = element;
        }

        /// <summary>
        /// Sets the ending direction of the arc to be perpendicular to an Element.
        /// </summary>
        public void SetEndDirectionByElementPerpendicular(LinearEntity2d element)
        {
            m_endMethod = ArcDefinitionMethod.PerpendicularPoint;
            m_endElement = element;
        }
    }
}
