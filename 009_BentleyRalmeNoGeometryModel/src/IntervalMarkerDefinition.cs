using System;
using System.Runtime.InteropServices;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
{
	/// <summary>Provides a mechanism for defining an extension or trim for the end of a linear element.</summary>
	/// <remarks>
	/// In addition to serving as a basic container for a UI interaction to pass results to SmartEntity, 
	/// this class is used to add a rule internest to a specific rule: either a <see cref="IntervalDefinitionRule"/> 
	/// or a rule related to an extension or trim of the start of a linear element. If none of these rules is already defined, 
	/// this class's <see cref="UpdateIntervalMarkerDefinitionRuleInterest"/> method will add a new rule as needed.
	/// </remarks>
	public class IntervalMarkerDefinition
	{
		private ExtendOrTrimMethod m_method = ExtendOrTrimMethod.None;
		private ExtendType m_extension;
		private Entity m_entity; // Point or Element for Ex:(TrimBy Point = Point, TrimByElementStart = Element)
		private LinearEntity2d m_baseElement; // linear element that is to be extended or trimmed.
		/// <summary>
		/// Tag used when a definition is built with the parameterless constructor; every other
		/// constructor overwrites it.
		/// </summary>
		private int m_intervalTag = 1; // default tag. 

		/// <summary>ExtendOrTrim method enum. Tell user and the rule how to extend or trim a element.</summary>
		public enum ExtendOrTrimMethod
		{
			/// <summary>None Trim method.</summary>
			None = 0,
			/// <summary>Trim By Point Defined.</summary>
			ByPoint = 1,
			/// <summary>Trim by Element Start.</summary>
			ByElementStartPoint = 2,
			/// <summary>Trim by Element EndPoint.</summary>
			ByElementEndPoint = 3,
			/// <summary>Trim by Distance From Start Point.</summary>
			BySignedStartDistance = 4,
			/// <summary>Trim by Distance From End Point.</summary>
			BySignedEndDistance = 5
		}

		/// <summary>Initializes a new instance of the <see cref="IntervalMarkerDefinition"/> class.</summary>
		public IntervalMarkerDefinition() 
		{
		}

		/// <summary>Initializes a new instance of the <see cref="IntervalMarkerDefinition"/> class. Create a new IntervalMarkerDefinition object with Local PointEntity2d Object.</summary>
		/// <param name="baseElement">Linear Element used for interval extension or trimming.</param>
		/// <param name="point">Local point object.</param>
		/// <param name="intervalTag">Interval tag number.</param>
		public IntervalMarkerDefinition(LinearEntity2d baseElement, PointEntity2d point, int intervalTag) 
		{
			// Only ByPoint stores a PointEntity2d in m_entity, and GetExtendOrTrimTangentVector
			// relies on that when it casts.
			m_method = IntervalMarkerDefinition.ExtendOrTrimMethod.ByPoint;
			m_entity = point;
			m_baseElement = baseElement;
			m_intervalTag = intervalTag;
		}
		/// <summary>Initializes a new instance of the <see cref="IntervalMarkerDefinition"/> class. Create a new IntervalMarkerDefinition object with LinearEntity2d Object.</summary>
		/// <param name="baseElement">Linear Element used for interval extension or trimming.</param>
		/// <param name="linearEntity">Target linear element.</param>
		/// <param name="startPoint">Boolean: true = start point of target element to use, false = end point of target element to use.</param>
		/// <param name="intervalTag">Interval tag number.</param>
		public IntervalMarkerDefinition(LinearEntity2d baseElement, LinearEntity2d linearEntity, bool startPoint, int intervalTag) 
		{
			// The target element's start or end is chosen here. Whether it marks the beginning or
			// the end of the base element is decided later by GetExtendOrTrimDirection.
			m_method = (startPoint) ? IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementStartPoint : IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementEndPoint;
			m_entity = linearEntity;
			m_baseElement = baseElement;
			m_intervalTag = intervalTag;
		}

		/// <summary>Initializes a new instance of the <see cref="IntervalMarkerDefinition"/> class. Create a new IntervalMarkerDefinition object with SignedDistanceParameter Object.</summary>
		/// <param name="baseElement">Linear Element used for interval extension or trimming.</param>
		/// <param name="distance">Target SignedDistanceParameter of target linear element.</param>
		/// <param name="startDistance">Boolean: true = consider distance from startpoint when extend or trimming, false = consider distance from endpoint when extend or trimming.</param>
		/// <param name="intervalTag">Interval tag number.</param>
		public IntervalMarkerDefinition(LinearEntity2d baseElement, SignedDistanceParameter distance, bool startDistance, int intervalTag) 
		{
			if (startDistance)
				m_method = IntervalMarkerDefinition.ExtendOrTrimMethod.BySignedStartDistance;
			else
				m_method = IntervalMarkerDefinition.ExtendOrTrimMethod.BySignedEndDistance;

			// For the signed-distance methods, m_entity holds the distance parameter rather than a
			// geometric entity, so no tangent is computed for them.
			m_entity = distance;
			m_baseElement = baseElement;
			m_intervalTag = intervalTag;
		}

		/// <summary>Gets or Set the end marker entity.</summary>
		public Entity Entity 
		{
			get {return m_entity;}
			set {m_entity = value;}
		}

		/// <summary>Return the element being extended or trimmed.</summary>
		public LinearEntity2d BaseElement
		{
			get { return m_baseElement; }
		}

		/// <summary>Gets or set the Extends And Trim method that is used.</summary>
		public ExtendOrTrimMethod Method 
		{
			get {return m_method;}
			set {m_method = value;}
		}

		/// <summary>Gets or set the extention type.</summary>
		public ExtendType ExtensionType
		{
			get { return m_extension; }
			set { m_extension = value; }
		}

		/// <summary>Gets or set the interval tag.</summary>
		public int IntervalTag
		{
			get { return m_intervalTag; }
			set { m_intervalTag = value; }
		}

		/// <summary>Update the Interval Definition Rule on the base linear element.</summary>
		/// <param name="ruleInterest">The rule interest to set the parameter on the element.</param>
		/// <returns>The rule interest that was modified.</returns>
		internal IntervalMarkerDefinitionRuleInterest UpdateIntervalMarkerDefinitionRuleInterest (IntervalMarkerDefinitionRuleInterest ruleInterest)
		{
			// With no method chosen, no rule or rule interest is created or changed, and callers
			// receive null.
			if (m_method == ExtendOrTrimMethod.None)
				return null;

			// is there an IntervalDefinitionRule on the element or existing IntervalDefinitionRuleInterest?
			IntervalDefinitionRule intervalDefinitionRule = (ruleInterest != null) ? ruleInterest.GetRule() as IntervalDefinitionRule : null;
              
			// If there is a startpoint or endpoint trim
			bool directionBool = GetExtendOrTrimDirection();
            
			// if the start point or endpoint is a polyline then update intervalPoint otherwise 
			// it will mean start point or endpoint trim and allow only extend to extend or trim.
			if (m_entity is LinearEntity2d && ((LinearEntity2d)m_entity).State != State.Valid)
				directionBool = true;
            
			// if the base linear entity already has a rule just use it
			if (intervalDefinitionRule == null && BaseElement.IntervalDefinition != null)
				intervalDefinitionRule = BaseElement.IntervalDefinition.Rule;
            
			// create new IntervalMarkerDefinitionRules on the fly for the element
			if (intervalDefinitionRule == null)
			{
				// For ByElementStartPoint, true places this definition in the second argument and
				// false in the first. Every other method uses the opposite mapping, so ByPoint and
				// the distance methods, whose direction is always true, land in the first
				// argument.
				if (m_method == ExtendOrTrimMethod.ByElementStartPoint)
					intervalDefinitionRule = BaseElement.AddIntervalDefinition (directionBool ? null : this, directionBool ? this : null);
				else
					intervalDefinitionRule = BaseElement.AddIntervalDefinition (!directionBool ? null : this, !directionBool ? this : null);
			}
			else // add the rule interest to the rule
			{
				// An existing interest is re-attached to the begin or end slot and then refreshed.
				// Without one, the definition is written straight into the rule.
				if (ruleInterest != null)
				{
					// set a rule interest as the base element is being updated
					if ((m_method == ExtendOrTrimMethod.ByElementStartPoint && directionBool == true) || (m_method == ExtendOrTrimMethod.ByElementEndPoint && directionBool == false))
						intervalDefinitionRule.SetIntervalMarkerDefinitionRuleInterestAsEnd (ruleInterest);
					else
						intervalDefinitionRule.SetIntervalMarkerDefinitionRuleInterestAsBegin (ruleInterest);

					// The interest is refreshed only after it has been placed in its slot, so it
					// takes this definition's method and entity.
					ruleInterest.SetIntervalMarkerDefinition (this);
				}
				else // update a rule
				{
					if ((m_method == ExtendOrTrimMethod.ByElementStartPoint && directionBool == true) || (m_method == ExtendOrTrimMethod.ByElementEndPoint && directionBool == false))
                        intervalDefinitionRule.SetEndIntervalMarker (this);
                    else
                        intervalDefinitionRule.SetBeginIntervalMarker (this, true);
				}
			}

			// return the RuleInterest
			if (ruleInterest == null)
			{
				// The created or updated interest is looked up by entity from the slot that the
				// mapping above chose.
				if(m_method == ExtendOrTrimMethod.ByElementStartPoint)            
					ruleInterest = (directionBool) ? intervalDefinitionRule.GetEndIntervalMarkerDefinitionRuleInterest (this.Entity) : intervalDefinitionRule.GetStartIntervalMarkerDefinitionRuleInterest (this.Entity);
				else 
					ruleInterest = (!directionBool) ? intervalDefinitionRule.GetEndIntervalMarkerDefinitionRuleInterest (this.Entity) : intervalDefinitionRule.GetStartIntervalMarkerDefinitionRuleInterest (this.Entity);                 
			}
			return ruleInterest;		
		}

		private DVector3d GetExtendOrTrimTangentVector(ExtendType extendType)
		{
			// Stays at the default point for the distance methods. Those methods never reach here,
			// because GetExtendOrTrimDirection returns before computing a tangent for them.
			DPoint3d toPoint = new DPoint3d();
			switch (m_method)
			{
			case IntervalMarkerDefinition.ExtendOrTrimMethod.ByPoint:
				toPoint = ((PointEntity2d) m_entity).Coordinates;
				break;
			case IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementStartPoint:
				toPoint = ((LinearEntity2d) m_entity).BaseGeometry.StartPoint.Coordinates;
				break;
			case IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementEndPoint:
				toPoint = ((LinearEntity2d) m_entity).BaseGeometry.EndPoint.Coordinates;
				break;
			}

			// The base element's geometry is used, not the target's. The vector points along the
			// base element toward the point's projection.
			return this.GetTangentVector(this.BaseElement.BaseGeometry, toPoint, extendType);
		}

		internal bool GetExtendOrTrimDirection()
		{
			ExtendType extend = ExtensionType;

			switch (m_method)
			{
				case IntervalMarkerDefinition.ExtendOrTrimMethod.ByPoint:
				case IntervalMarkerDefinition.ExtendOrTrimMethod.BySignedStartDistance:
				case IntervalMarkerDefinition.ExtendOrTrimMethod.BySignedEndDistance:
					// Point and distance markers do not depend on the target's orientation, so
					// they always report true.
					return true;
				case IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementStartPoint:
				case IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementEndPoint:
					DVector3d tangentVect = GetExtendOrTrimTangentVector(extend);
					LinearPoint pointOfInterest = (m_method == ExtendOrTrimMethod.ByElementStartPoint) 
						? ((LinearEntity2d) m_entity).BaseGeometry.StartPoint : ((LinearEntity2d) m_entity).BaseGeometry.EndPoint;
					// True only when the base tangent and the target's tangent at the chosen end
					// point the same way. A perpendicular result (0.0) gives false.
					return tangentVect.DotProduct(pointOfInterest.TangentVector.X, pointOfInterest.TangentVector.Y, pointOfInterest.TangentVector.Z) > 0.0;
				default:
                    // Covers None and any value outside the enum.
                    return true;
			}
		}

		private DVector3d GetTangentVector(LinearElement baseElement, DPoint3d toPoint, ExtendType extendType)
		{
			// The geometry is extended first so that a target lying beyond either end of the base
			// element still projects onto it.
			LinearElement vectorLine = Helpers.ExtendElement(baseElement);

			return vectorLine.ProjectPointOnPerpendicular(toPoint).TangentVector;
		}
    }
}
