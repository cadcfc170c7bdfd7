/*
 * Builds a curve set that joins an offset back element to an offset ahead element and passes
 * through a stored thru point, with an optional transition arc at either end. ConstructTarget
 * first fills the two extended offset fields. It then either hands the job to a TLCLT constructor
 * aimed at the thru point, or picks a Style and lets CalculateThruPointSolution bisect along the
 * back offset, calling one ConstructTarget* builder per trial point until the curve reaches the
 * thru point. Every builder reads the shared offset fields, so SetOffsetElements must run first,
 * and the bisection may reverse the back offset in place. Once a result exists, the solved radius
 * and the transition length or deflection are written back into the rule's entries, and the tag
 * members number the components present for tag lookup.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using Bentley.Logging;
using ComplexConstructions = Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using LinearEntry = Bentley.RalmeNo.GeometryModel.LinearEntity2d;
using LinearPoint = Bentley.RalmeNo.LinearGeometry.LinearPoint;

namespace Bentley.RalmeNo.GeometryModel
{
	/// <summary>
	/// An arc that joins two linear elements and a thru point.
	/// </summary>
	public class BulletArcRule : ComplexTransitionRule, IGeometryTagProvider
	{
		/// <summary>
		/// Construction style used when solving for the thru point.
		/// </summary>
		protected enum Style : int
		{
			/// <summary>
			/// Placeholder.
			/// </summary>
			None,
			/// <summary>
			/// a floating arc blended between the offset elements which passes thru the thru point
			/// </summary>
			SingleArc,
			/// <summary>
			/// floating radius back curve with floating spiral=spiral back
			/// </summary>
			TwoCenterArc_FloatRadiusBack,
			/// <summary>
			/// floating radius back curve with floating spiral=spiral ahead
			/// </summary>
			TwoCenterArc_FloatRadiusAhead,
			/// <summary>
			/// cater returning opposite direction of initial position - floating spiral back=spiral back
			/// </summary>
			TwoCenterArc_FloatBack,
			/// <summary>
			/// cater returning opposite direction of initial position - floating spiral ahead=spiral ahead
			/// </summary>
			TwoCenterArc_FloatAhead,
			/// <summary>
			/// floating radius back curve with floating radius=float back curve
			/// </summary>
			ThreeCenterArc_FloatRadius,
			/// <summary>
			/// floating back spiral with floating radius=float ahead curve
			/// </summary>
			ThreeCenterArc_FloatBack,
			/// <summary>
			/// floating ahead spiral with floating radius=float ahead curve
			/// </summary>
			ThreeCenterArc_FloatAhead
		}

		#region Tags

		#region EntryTags

		/// <summary>
		/// Symbolic tags for the Entrys
		/// </summary>
		private enum EntryTag : int
		{
			/// <summary>
			/// Simple tag for the ThruPoint property.
			/// </summary>
			ThruPoint = 100
		}

		#endregion EntryTags

		#region StringTags

		/// <summary>
		/// Set of simple tags used to get/set the named properties for this class.
		/// </summary>
		public static class Tags
		{
			#region Fields

			/// <summary>
			/// Cached tag objects, one per curve-set component. Each is passed by reference to
			/// GeometryTag.InitializeTag from its property below, together with the matching string
			/// constant and CurveSetComponent value.
			/// </summary>
			private static GeometryTag s_backTaper;
			private static GeometryTag s_backTransition;
			private static GeometryTag s_curve;
			private static GeometryTag s_aheadTransition;
			private static GeometryTag s_aheadTaper;

			#endregion Fields

			#region Properties

			/// <summary> The tag for this specific geometry property.</summary>
			public static GeometryTag BackTaper
			{
				get { return GeometryTag.InitializeTag(ref s_backTaper, TAG_BackTaper, CurveSetComponent.BackTaper); }
			}

			/// <summary> The tag for this specific geometry property.</summary>
			public static GeometryTag BackTransition
			{
				get { return GeometryTag.InitializeTag(ref s_backTransition, TAG_BackTransition, CurveSetComponent.BackTransition); }
			}

			/// <summary> The tag for this specific geometry property.</summary>
			public static GeometryTag Curve
			{
				get { return GeometryTag.InitializeTag(ref s_curve, TAG_Curve, CurveSetComponent.Curve); }
			}

			/// <summary> The tag for this specific geometry property.</summary>
			public static GeometryTag AheadTransition
			{
				get { return GeometryTag.InitializeTag(ref s_aheadTransition, TAG_AheadTransition, CurveSetComponent.AheadTransition); }
			}

			/// <summary> The tag for this specific geometry property.</summary>
			public static GeometryTag AheadTaper
			{
				get { return GeometryTag.InitializeTag(ref s_aheadTaper, TAG_AheadTaper, CurveSetComponent.AheadTaper); }
			}

			#endregion Properties
		}

		#endregion  StringTags

		#endregion Tags

		#region IGeometryTagProvider Members
		/// <summary>
		/// Names handed to GeometryTag.InitializeTag by the Tags properties; each one pairs with
		/// one CurveSetComponent.
		/// </summary>
		private const string TAG_BackTaper = "BulletBackTaper";
		private const string TAG_BackTransition = "BulletBackTransition";
		private const string TAG_Curve = "BulletCurve";
		private const string TAG_AheadTransition = "BulletAheadTransition";
		private const string TAG_AheadTaper = "BulletAheadTaper";

		/// <summary>
		/// Get a list of geometry tags that actually have elements for this cell
		/// </summary>
		/// <returns></returns>
		private List<GeometryTagBucket> GetValidGeometryTags()
		{
			// Numbers only the components that exist, starting at 1, in the order BackTaper,
			// BackTransition, Curve, AheadTransition, AheadTaper. A bucket's index therefore
			// depends on what precedes it: with no back taper and no back transition, Curve gets
			// index 1 and AheadTransition gets index 2.
			List<GeometryTagBucket> retVal = new List<GeometryTagBucket>(5);
			int index = 0;

			if (null != GetBackTaperGeometry())
				retVal.Add(new GeometryTagBucket(++index, Tags.BackTaper));
			if (null != GetBackTransitionGeometry())
				retVal.Add(new GeometryTagBucket(++index, Tags.BackTransition));
			if (null != GetCurveGeometry())
				retVal.Add(new GeometryTagBucket(++index, Tags.Curve));
			if (null != GetAheadTransitionGeometry())
				retVal.Add(new GeometryTagBucket(++index, Tags.AheadTransition));
			if (null != GetAheadTaperGeometry())
				retVal.Add(new GeometryTagBucket(++index, Tags.AheadTaper));

			return retVal;
		}

		/// <summary>
		/// Explicit interface member; it forwards to the private builder, so the list is recomputed
		/// on every call.
		/// </summary>
		List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags()
		{
			return GetValidGeometryTags();
		}

		LinearElement IGeometryTagProvider.GetGeometryFromTag(GeometryTag tag)
		{
			// Rebuilds the bucket list first so the lookup uses the current numbering. The
			// target's base geometry is cast with 'as', which gives null when it is not a
			// LinearComplex.
			return GeometryTag.GetGeometryFromTag(tag, GetValidGeometryTags(), TargetLinearEntity.BaseGeometry as LinearComplex);
		}

		#endregion IGeometryTagProvider Members
		ILogger m_logger;
		/// <summary>
		/// Created on first read and cached in m_logger, named after the runtime type so that a
		/// subclass logs under its own name.
		/// </summary>
		private ILogger Log
		{
			get
			{
				if (null == m_logger)
					m_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger(GetType().ToString());
				return m_logger;
			}
		}

		#region Fields

		/// <summary>
		/// Which curve may float while the thru point is solved. ConstructTarget picks its Style
		/// from this value, and None keeps the TLCLT path open when the offsets intersect. It stays
		/// None until the constructor or the FloatElement setter replaces it.
		/// </summary>
		OptionEntry<FloatingElement> m_floatingElement = new OptionEntry<FloatingElement>(FloatingElement.None);

		/// <summary>
		/// Extended offset copies of the back and ahead elements. SetOffsetElements rebuilds them
		/// at the start of each ConstructTarget call, and every builder below reads them.
		/// CalculateThruPointSolution may reverse the back copy in place, so later builders in the
		/// same call see the reversed direction.
		/// </summary>
		LinearElement offsetFromStartElement;
		LinearElement offsetFromEndElement;

		#endregion Fields
		#region Construction

		/// <summary> Construct, without populating the geometry (for factory use). 
		/// This constructor is protected to prevent inappropriate usage (e.g. outside CreateCopy()), whose failure to
		/// set up an instance correctly, can lead to exceptions being thrown later. </summary>
		protected BulletArcRule() { }

		/// <summary>Factory method to create an uninitialized 'empty' instance of the same class type as this one.
		/// This method is used by the benefit extension persistence code which manages the rollover.</summary>
		/// <returns>An 'empty' instance of this class.</returns>
		internal static BulletArcRule Create()
		{
			// Returns an instance with no entries. ThruPoint stays null until SetThruPoint adds
			// it, and CheckIntegrity reports that case.
			return new BulletArcRule();
		}

		/// <summary> Construct. </summary>
		public BulletArcRule(Model.CivilModel civilModel, 
			Objects.OptionEntry<FilletMethod> method,		// required
			PointEntry thruPoint,							// required
			LinearEntry backElementReference,				// required
			OffsetEntry backOffset,							// optional
			TaperDefinition backTaperDefinition,			// optional
			TransitionDefinition backTransitionDefinition,	// optional
			LinearEntry aheadElementReference,				// required
			OffsetEntry aheadOffset,						// optional
			TaperDefinition aheadTaperDefinition,			// optional
			TransitionDefinition aheadTransitionDefinition, // optional
			OptionEntry<ComplexConstructions.TransitionSector> sector,
			OptionEntry<FloatingElement> floatingElement,	// optional
			RadiusEntry radius,								// optional
			OptionEntry<TransitionExtendOrTrimElementOption> truncateOption,
			ILinearEntity2dFactory factory,
			IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)	
			: base(civilModel, method, radius, backElementReference, backOffset, backTaperDefinition, backTransitionDefinition,
			aheadElementReference, aheadOffset, aheadTaperDefinition, aheadTransitionDefinition, sector, truncateOption, constrainedPointEntity2dFactory)
		{
			// Stored under EntryTag.ThruPoint as a shallow copy, not as the caller's entry. The
			// thru point and the floating option are both in place before CreateGeometry is
			// called; ConstructTarget reads each of them.
			AddEntry((uint)EntryTag.ThruPoint, thruPoint.ShallowCopy());

			m_floatingElement = floatingElement;

			CreateGeometry(factory, false);
		}

		#endregion Construction

		#region Properties

		/// <summary> PointEntry indicating the position between the back and ahead elements that delimits the end of the back curve and the beginning of the ahead curve. </summary>
		public override PointEntry ThruPoint { get { return (PointEntry)GetEntry((uint)EntryTag.ThruPoint); } }

		/// <summary>
		/// Get/set which element will be kept in its initial position, the other will be modified.
		/// </summary>
		public OptionEntry<FloatingElement> FloatElement
		{
			// Plain field access; setting a new option does not rebuild any geometry here.
			get { return m_floatingElement; }
			set { m_floatingElement = value; }
		}

		#endregion Properties

		#region Public Methods

		/// <summary> Set the target point.</summary>
		public void SetThruPoint(PointEntry thruPoint)
		{
			// Adds the entry when none exists, as on an instance from Create(). Otherwise it
			// replaces the stored copy with a fresh shallow copy, unless the argument compares
			// equal to the stored entry.
			if (GetEntry((uint)EntryTag.ThruPoint) == null)
			{
				AddEntry((uint)EntryTag.ThruPoint, thruPoint.ShallowCopy());
			}
			else
			{
				if (ThruPoint != thruPoint)
					ReplaceEntry((uint)EntryTag.ThruPoint, ThruPoint, thruPoint.ShallowCopy());
			}
		}
		#endregion Public Methods

		/// <summary>
		/// Offsets both base elements by their own offset values, then extends or trims each end by
		/// 1000000. This lets the builders find intersections and perpendicular projections beyond
		/// the original extents.
		/// </summary>
		private void SetOffsetElements()
		{
			LinearElement backElement = BackElement.BaseGeometry;
			LinearElement aheadElement = AheadElement.BaseGeometry;
			double backOffset = BackOffset.Value;
			double aheadOffset = AheadOffset.Value;
			offsetFromStartElement = backElement.GetOffsetElement(backOffset);
			offsetFromEndElement = aheadElement.GetOffsetElement(aheadOffset);

			offsetFromStartElement = offsetFromStartElement.ExtendOrTrimBegin(1000000);
			offsetFromStartElement = offsetFromStartElement.ExtendOrTrimEnd(1000000);
			offsetFromEndElement = offsetFromEndElement.ExtendOrTrimBegin(1000000);
			offsetFromEndElement = offsetFromEndElement.ExtendOrTrimEnd(1000000);
		}

		/// <summary>
		/// Searches along the back offset for a start point whose construction passes through
		/// thruPoint. An inner bisection of at most 50 trials halves the interval [lowLimit,
		/// distanceAlongStartElem]. An outer loop allows a second pass when the first ends with no
		/// result or with its low bound at either end of the element. The method returns the
		/// construction built at the last trial point, or null.
		/// </summary>
		private LinearElement CalculateThruPointSolution(Style style, DPoint3d thruPoint)
		{
			// Feet of the thru point on both offsets. Only the back foot sets the search range,
			// and it is taken again if the back offset is reversed.
			LinearPoint pointStartBack = offsetFromStartElement.ProjectPointOnPerpendicular(thruPoint);
			LinearPoint pointEndAhead = offsetFromEndElement.ProjectPointOnPerpendicular(thruPoint);

			LinearIntersectionCollection fillSeperation = offsetFromStartElement.Intersect(offsetFromEndElement);
			LinearElement results = null;
			DPoint3d starter;
			// Counts outer passes. On a failed trial with no earlier success, pass 0 pulls the
			// high bound down and pass 1 raises the low bound.
			int depth = 0;
			// Bisection stops when the two bounds are within this distance. The outer loop also
			// uses it to tell whether the low bound reached 0 or the element's length.
			double tolerance = 0.001;
			double distanceAlongBack = 0.0;

			double distanceAlongStartElem;

			double lowLimit = 0.0;

			bool foundSolution = false;
			double onSegLow = 0.0;
			double onSegHigh = 0.0;
			double check = 0.0;

			// need to set the range for where the point can be
			// if they intersect at (0.0, 2*Length), we only need to look on the positive offset element
			do
			{
				// Each outer pass restarts from the full element, then narrows to the side of the
				// first offset intersection that holds the thru point's foot. With a length of
				// 2000 and an intersection at 800, a foot at 1200 gives [800, 2000] and a foot at
				// 500 gives [0, 800].
				distanceAlongStartElem = offsetFromStartElement.Length;
				lowLimit = 0.0;

				double dAlongSeparation = 0.0;
				if (fillSeperation.Count > 0)
				{
					dAlongSeparation = fillSeperation.Item(0).PointOn1.DistanceAlong;
					if (pointStartBack.DistanceAlong > dAlongSeparation)
					{
						lowLimit = dAlongSeparation;
						distanceAlongStartElem = offsetFromStartElement.Length;
					}
					else
					{
						lowLimit = 0.0;
						distanceAlongStartElem = dAlongSeparation;
					}
				}

				// try 50 times before aborting
				double attemptCount = distanceAlongStartElem;
				// Caps the inner loop. An interval of 1000 reaches the 0.001 tolerance after about
				// 20 halvings, since 1000 / 2^20 is about 0.00095, so the cap matters only for
				// very long ranges or stalled searches.
				const double maxAttempts = 50.0;
				double attempts = 0.0;

				// check the direction of the start element with a single arc solution
				distanceAlongBack = (distanceAlongStartElem + lowLimit) / 2.0;
				// A single-arc probe at the midpoint tests the back offset's direction, whatever
				// the style. For non-loop methods, a start tangent more than 0.1 rad off the
				// element's start tangent reverses the element. For Loop, a tangent within 0.1 rad
				// reverses it. After a reversal, the intersection, the foot and the range are
				// taken again.
				starter = offsetFromStartElement.GetPointAtDistanceOffset(distanceAlongBack, 0.0).Coordinates;
				results = ConstructTarget1(starter);

				if (results != null)
				{
					if ((FilletType.Value != FilletMethod.Loop && Math.Abs(results.StartPoint.TangentDirection - offsetFromStartElement.StartPoint.TangentDirection) > 0.1) ||
						(FilletType.Value == FilletMethod.Loop && Math.Abs(results.StartPoint.TangentDirection - offsetFromStartElement.StartPoint.TangentDirection) < 0.1))
					{
						((Line)offsetFromStartElement).Reverse();
						// Everything measured along the back offset is taken again after the
						// reversal, since the bounds below are distances along it.
						fillSeperation = offsetFromStartElement.Intersect(offsetFromEndElement);
						pointStartBack = offsetFromStartElement.ProjectPointOnPerpendicular(thruPoint);
						if (fillSeperation.Count > 0)
						{
							dAlongSeparation = fillSeperation.Item(0).PointOn1.DistanceAlong;
							if (pointStartBack.DistanceAlong > dAlongSeparation)
							{
								lowLimit = dAlongSeparation;
								distanceAlongStartElem = offsetFromStartElement.Length;
							}
							else
							{
								lowLimit = 0.0;
								distanceAlongStartElem = dAlongSeparation;
							}
						}
					}
				}

				do
				{
					attempts++;
					// The trial point is the midpoint of the current interval, taken on the back
					// offset itself at zero offset.
					distanceAlongBack = (distanceAlongStartElem + lowLimit) / 2.0;
					starter = offsetFromStartElement.GetPointAtDistanceOffset(distanceAlongBack, 0.0).Coordinates;

					// Each style maps to one builder; style None leaves the method at once with
					// null.
					switch (style)
					{
						case Style.SingleArc:
							results = ConstructTarget1(starter);
							break;
						case Style.TwoCenterArc_FloatRadiusBack:
							results = ConstructTarget2RB(starter);
							break;
						case Style.TwoCenterArc_FloatRadiusAhead:
							results = ConstructTarget2RA(starter);
							break;
						case Style.TwoCenterArc_FloatAhead:
							results = ConstructTarget2A(starter);
							break;
						case Style.TwoCenterArc_FloatBack:
							results = ConstructTarget2B(starter);
							break;
						case Style.ThreeCenterArc_FloatRadius:
							results = ConstructTarget3(starter);
							break;
						case Style.ThreeCenterArc_FloatAhead:
							results = ConstructTarget3A(starter);
							break;
						case Style.ThreeCenterArc_FloatBack:
							results = ConstructTarget3B(starter);
							break;
						default:
							return null;
					}

					if (results != null)
					{
						// A success records the interval and stores the trial distance in check. A
						// later failure can then tell whether it came from moving a bound onto
						// that successful point.
						foundSolution = true;
						onSegLow = lowLimit;
						onSegHigh = distanceAlongStartElem;
						check = distanceAlongBack;
						// Chooses the arc the thru point belongs to. This is the central curve,
						// unless the thru point's foot lies on its extension with negative
						// distance and a back transition exists, or with positive distance and an
						// ahead transition exists; in those cases that transition arc is used.
						CircularArc resArc = GetBulletCurveGeometry(results, style);

						CircularArc backTransArc = GetBulletBackTransitionGeometry(results, style);
						CircularArc aheadTransArc = GetBulletAheadTransitionGeometry(results, style);

						LinearPoint userPoint = resArc.ProjectPointOnPerpendicular(thruPoint);
						if ((backTransArc != null) && userPoint.IsOnExtension && (userPoint.DistanceOnExtension < 0.0))
						{
							resArc = backTransArc;
							userPoint = resArc.ProjectPointOnPerpendicular(thruPoint);
						}
						else if ((aheadTransArc != null) && userPoint.IsOnExtension && (userPoint.DistanceOnExtension > 0.0))
						{
							resArc = aheadTransArc;
							userPoint = resArc.ProjectPointOnPerpendicular(thruPoint);
						}
						
						// Projects the thru point onto the line from the arc point toward the
						// arc's center. A negative extension distance puts the thru point before
						// the arc point, on the side away from the center. For non-loop methods
						// that raises the low bound to the trial point; any other position pulls
						// the high bound down to it. Loop swaps both moves.
						LinearPoint userPoint2 = new Line(userPoint.Coordinates, resArc.CenterPoint).ProjectPointOnPerpendicular(thruPoint);
						if (userPoint2.IsOnExtension)
						{
							if (userPoint2.DistanceOnExtension < 0.0)
							{
								if (FilletType.Value != FilletMethod.Loop)
									lowLimit = distanceAlongBack;
								else
									distanceAlongStartElem = distanceAlongBack;
							}
							else
							{
								if (FilletType.Value != FilletMethod.Loop)
									distanceAlongStartElem = distanceAlongBack;
								else
									lowLimit = distanceAlongBack;
							}
						}
						else
						{
							if (FilletType.Value != FilletMethod.Loop)
								distanceAlongStartElem = distanceAlongBack;
							else
								lowLimit = distanceAlongBack;
						}
					}
					else
					{
						// A failed trial. If the last success sat exactly on the low bound, the
						// saved low bound is restored and the high bound drops to this trial; if
						// it sat on the high bound, the mirror move applies. With no such success,
						// the first pass shrinks from the high side and the second from the low
						// side.
						if (foundSolution && check == lowLimit)
						{
							lowLimit = onSegLow;
							distanceAlongStartElem = distanceAlongBack;
						}
						else if (foundSolution && check == distanceAlongStartElem)
						{
							lowLimit = distanceAlongBack;
							distanceAlongStartElem = onSegHigh;
						}
						else
						{
							if (depth == 0)
								distanceAlongStartElem = distanceAlongBack;
							else
								lowLimit = distanceAlongBack;
						}
					}

				} while (!BCMath.DoublesNearEqual(distanceAlongStartElem, lowLimit, tolerance) && (attempts < maxAttempts));

				// A second pass runs only when the first ended with no result, or with its low
				// bound within tolerance of 0 or of the element's length, meaning it was pinned to
				// an end of the range.
				depth++;
			} while ((depth < 2) && ((results == null) || (Math.Abs(lowLimit) < tolerance) || (Math.Abs(lowLimit - offsetFromStartElement.Length) < tolerance)));

			// default back to the original
			switch (style)
			{
				case Style.SingleArc:
					results = ConstructTarget1(starter);
					break;
				case Style.TwoCenterArc_FloatRadiusBack:
					results = ConstructTarget2RB(starter);
					break;
				case Style.TwoCenterArc_FloatRadiusAhead:
					results = ConstructTarget2RA(starter);
					break;
				case Style.TwoCenterArc_FloatAhead:
					results = ConstructTarget2A(starter);
					break;
				case Style.TwoCenterArc_FloatBack:
					results = ConstructTarget2B(starter);
					break;
				case Style.ThreeCenterArc_FloatRadius:
					results = ConstructTarget3(starter);
					break;
				case Style.ThreeCenterArc_FloatAhead:
					results = ConstructTarget3A(starter);
					break;
				case Style.ThreeCenterArc_FloatBack:
					results = ConstructTarget3B(starter);
					break;
				default:
					results = null;
					break;
			}

			// Returns the construction that the switch above rebuilt at the final trial point, or
			// null when that build failed or the style is None.
			if (results != null)
			{
				double error = Math.Abs((results.ProjectPointOnPerpendicular(thruPoint).Offset));
				return results;
			}

			return null;
		}
		#region Private Methods

		/// <summary>
		/// Builds one arc from startPoint's foot on the back offset toward the ahead offset. When
		/// the offsets meet once, the radius comes from the distance d between that foot and the
		/// intersection and the acute angle a between the elements: r = d * tan(a / 2), so d = 100
		/// and a = 90 degrees give r = 100. Otherwise the radius is half the difference of
		/// startPoint's two offsets, so parallel offsets 20 apart with startPoint on the back one
		/// give r = 10.
		/// </summary>
		protected LinearElement ConstructTarget1(DPoint3d startPoint)
		{
			// find the foot of the perpendicular to the plane element from the start point
			CircularArc thirdElement = null;
			DPoint3d tanPoint = offsetFromStartElement.ProjectPointOnPerpendicular(startPoint).Coordinates;
			DPoint3d targetPoint = offsetFromEndElement.ProjectPointOnPerpendicular(startPoint).Coordinates;
			double startFlow = offsetFromStartElement.ProjectPointOnPerpendicular(startPoint).TangentDirection;
			// startFlow is turned a quarter turn from the back element's direction, with the sign
			// of the side the ahead foot lies on. Loop fillets spin counterclockwise, all other
			// methods clockwise.
			double direction = Math.Sign(offsetFromStartElement.ProjectPointOnPerpendicular(targetPoint).Offset);
			Hand startHand = Hand.Clockwise;
			if (FilletType.Value == FilletMethod.Loop)
				startHand = Hand.CounterClockwise;

			startFlow += (direction) * (Math.PI / 2);

			LinearIntersectionCollection intersections = offsetFromStartElement.Intersect(offsetFromEndElement);
			// if offset elements intersect at one point, find radius for single centered fillet
			if (intersections.Count == 1)
			{
				DPoint3d coordinateA1 = tanPoint;
				DPoint3d startTarget = intersections.Item(0).PointOn1.Coordinates;
				double distAT = BCMath.Distance2d(coordinateA1.X, coordinateA1.Y, startTarget.X, startTarget.Y);

				// find the angle between offset elements
				double tangentBetween = Math.Abs(BCMath.AngleBetweenDirections(offsetFromStartElement.StartPoint.TangentDirection, offsetFromEndElement.EndPoint.TangentDirection));

				// if the angle is an obtuse angle, you will need to change it to the more acute angle by subtracting it from pi
				if (tangentBetween > Math.PI / 2)
					tangentBetween = Math.PI - tangentBetween;

				// The bulge is the supplement of that angle. This first arc only locates a center;
				// the arc is then rebuilt from the back foot to the ahead offset's foot below that
				// center, so that it ends on the ahead element.
				double newRadius = Math.Abs(distAT * Math.Tan(tangentBetween / 2));
				double newBulge = Math.PI - tangentBetween;

				thirdElement = CircularArc.Create12(tanPoint, newRadius, startFlow, Math.Abs(newBulge), startHand);
				DPoint3d newCenter = thirdElement.CenterPoint;
				targetPoint = offsetFromEndElement.ProjectPointOnPerpendicular(newCenter).Coordinates;
				thirdElement = CircularArc.Create5(tanPoint, targetPoint, startFlow, startHand);

			}
			else // offset elements have no intersections
			{
				// find radius for 2nd fillet
				double radius = (Math.Abs(Math.Abs(offsetFromEndElement.ProjectPointOnPerpendicular(startPoint).Offset - offsetFromStartElement.ProjectPointOnPerpendicular(startPoint).Offset))) / 2.0;
				// Reached for any intersection count other than one, including two or more. The
				// arc runs from the back foot to the ahead foot, with half their offset difference
				// as radius.
				thirdElement = CircularArc.Create4(tanPoint, targetPoint, radius, startHand);
			}

			return ComplexConstructions.Util.ConstructSolution(false, false, offsetFromStartElement, offsetFromEndElement, thirdElement);
		}

		/// <summary>
		/// Ahead-side counterpart of ConstructTarget2B, working from startPoint's foot on the ahead
		/// offset with the ahead transition radius. A half-circle of that radius is cut with the
		/// back offset, and the TLCLT constructor fits the central curve between that circle and
		/// the back offset. The transition arc is then rebuilt between the ahead foot and the
		/// central curve's start, and both arcs are reversed to run from back to ahead. It returns
		/// null for a non-complex constructor result or for a central start that falls behind the
		/// circle.
		/// </summary>
		protected LinearElement ConstructTarget2A(DPoint3d startPoint)
		{
			// find the foot of the perpendicular to the plane element from the start point
			DPoint3d tanPoint = offsetFromStartElement.ProjectPointOnPerpendicular(startPoint).Coordinates;
			DPoint3d targetPoint = offsetFromEndElement.ProjectPointOnPerpendicular(startPoint).Coordinates;
			double startFlow = offsetFromEndElement.ProjectPointOnPerpendicular(startPoint).TangentDirection;
			double direction = Math.Sign(offsetFromEndElement.ProjectPointOnPerpendicular(tanPoint).Offset);
			Line line = Line.Create1(targetPoint, tanPoint);
			// spin direction
			Hand spinDirection;
			if (FilletType.Value == FilletMethod.Loop)
			{
				spinDirection = Hand.Clockwise;
			}
			else
				spinDirection = Hand.CounterClockwise;
			
			double transitionRadius = AheadTransitionRadius.Value;
			// A transition radius below Precision.OneThousandth cannot form a usable arc, so the
			// builder returns null.
			if (transitionRadius < Precision.OneThousandth)
				return null;
			
			// determine distance to new point
			DPoint3d newPoint = line.GetPointAtDistanceOffset(transitionRadius, 0.0).PointOnExtension;
			double distance = transitionRadius;

			// find foot from target to transition element, transition element flow
			startFlow += (direction) * (Math.PI / 2);

			// A half-circle sweep from the ahead foot; only its first cut with the back offset is
			// used below.
			CircularArc firstElement = CircularArc.Create12(targetPoint, distance, startFlow, Math.PI, spinDirection);

			// find tangent points between circular arc and plane element, if error, stop
			LinearIntersectionCollection intersections2 = firstElement.Intersect(offsetFromStartElement);
			if (intersections2.Count == 0)
				return null;

			DPoint3d newTarget = intersections2.Item(0).PointOn1.Coordinates;

			// determine 2nd transition element from back spiral tangent intersect to end point, assuming back spiral limit
			// start with start curve
			line = Line.Create1(newTarget, targetPoint);
			ComplexConstructions.TLCLTFromAnyToAnyConstructor constructor = new ComplexConstructions.TLCLTFromAnyToAnyConstructor(firstElement, offsetFromStartElement, true);
			// The near point sits 10 units along the line from the cut toward the ahead foot. It
			// selects the TransitionSector that the constructor solves in, using the rule's
			// current Radius.
			constructor.NearPoint = line.GetPointAtDistanceOffset(10.0, 0.0).Coordinates;
			constructor.Radius = Radius.Value;
			ComplexConstructions.TransitionSector newSector = constructor.GetNearPointSector();

			LinearElement solution = constructor.GetSolution(false, newSector);
			if (!(solution is LinearComplex))
				return null;

			// The first part of the constructor's complex is taken as the central arc. It is
			// rejected when its start projects onto the transition circle's extension with
			// negative distance.
			CircularArc target = (solution as LinearComplex).GetSubLinearElements()[0] as CircularArc;
			LinearPoint lp = firstElement.ProjectPointOnPerpendicular(target.StartPoint.Coordinates);
			if (lp.IsOnExtension && lp.DistanceOnExtension < 0)
				return null;

			// assuming tangent points on transition elements will not change
			// determine curvature of 1st fillet and tangent on plane element from point
			// if directional curvature limit has been exceded, error
			firstElement = CircularArc.Create4(targetPoint, target.StartPoint.Coordinates, transitionRadius, spinDirection);
			firstElement.Reverse();
			target.Reverse();
			// After both reversals the sweeps must share a sign; a negative product means the
			// transition and central arcs curve opposite ways.
			if ((firstElement.SweepAngle * target.SweepAngle) < 0)
				return null;

			return ComplexConstructions.Util.ConstructSolution(false, false, offsetFromStartElement, offsetFromEndElement, target, firstElement);
		}

		/// <summary>
		/// Floats the back transition. A three-quarter circle of the back transition radius from
		/// the back foot is cut with the ahead offset. The TLCLT constructor fits the central curve
		/// between that circle and the ahead offset, near a point 10 units from the cut toward the
		/// back foot. The transition arc is then rebuilt from the back foot to the central curve's
		/// start; no reversal is needed because the arcs already run from back to ahead.
		/// </summary>
		protected LinearElement ConstructTarget2B(DPoint3d startPoint)
		{
			// find the foot of the perpendicular to the plane element from the start point
			DPoint3d tanPoint = offsetFromStartElement.ProjectPointOnPerpendicular(startPoint).Coordinates;
			DPoint3d targetPoint = offsetFromEndElement.ProjectPointOnPerpendicular(startPoint).Coordinates;
			double startFlow = offsetFromStartElement.ProjectPointOnPerpendicular(startPoint).TangentDirection;
			double direction = Math.Sign(offsetFromStartElement.ProjectPointOnPerpendicular(targetPoint).Offset);
			Line line = Line.Create1(tanPoint, targetPoint);
			// spin direction
			Hand spinDirection;
			if (FilletType.Value == FilletMethod.Loop)
				spinDirection = Hand.CounterClockwise;
			else
				spinDirection = Hand.Clockwise;

			double transitionRadius = BackTransitionRadius.Value;
			if (transitionRadius < Precision.OneThousandth)
				return null;

			// determine distance to new point
			DPoint3d newPoint = line.GetPointAtDistanceOffset(transitionRadius, 0.0).PointOnExtension;
			double distance = transitionRadius;

			// find foot from target to transition element, transition element flow
			startFlow += (direction) * (Math.PI / 2);

			CircularArc firstElement = CircularArc.Create12(tanPoint, distance, startFlow, 3 * Math.PI / 2, spinDirection);

			// find tangent points between circular arc and plane element, if error, stop
			LinearIntersectionCollection intersections2 = firstElement.Intersect(offsetFromEndElement);
			if (intersections2.Count == 0)
				return null;	// no solution possible in this direction
			if (intersections2.Count == 2)
			{
				DPoint3d int1 = firstElement.Intersect(offsetFromEndElement).Item(0).PointOn1.Coordinates;
				DPoint3d int2 = firstElement.Intersect(offsetFromEndElement).Item(1).PointOn1.Coordinates;
			}


			// Only the first cut is used, also when the circle crosses the ahead offset twice.
			DPoint3d newTarget = intersections2.Item(0).PointOn1.Coordinates;

			// determine 2nd transition element from back spiral tangent intersect to end point, assuming back spiral limit
			// start with start curve
			line = Line.Create1(newTarget, tanPoint);
			ComplexConstructions.TLCLTFromAnyToAnyConstructor constructor = new ComplexConstructions.TLCLTFromAnyToAnyConstructor(firstElement, offsetFromEndElement, true);
			constructor.NearPoint = line.GetPointAtDistanceOffset(10.0, 0.0).Coordinates;
			constructor.Radius = Radius.Value;
			ComplexConstructions.TransitionSector newSector = constructor.GetNearPointSector();

			LinearElement solution = constructor.GetSolution(false, newSector);
			if (!(solution is LinearComplex))
				return null;

			CircularArc target = (solution as LinearComplex).GetSubLinearElements()[0] as CircularArc;
			LinearPoint lp = firstElement.ProjectPointOnPerpendicular(target.StartPoint.Coordinates);
			if (lp.IsOnExtension && lp.DistanceOnExtension < 0)
				return null;

			// assuming tangent points on transition elements will not change
			// determine curvature of 1st fillet and tangent on plane element from point
			// if directional curvature limit has been exceded, error
			firstElement = CircularArc.Create4(tanPoint, target.StartPoint.Coordinates, transitionRadius, spinDirection);
			// Besides equal sweep signs, the rebuilt transition must end within 0.1 rad of the
			// central curve's start direction, which keeps the joint tangent.
			if(Math.Abs(firstElement.EndPoint.TangentDirection - target.StartPoint.TangentDirection) > 0.1)
				return null;
	
			if((target.SweepAngle * firstElement.SweepAngle) < 0)
				return null;

			return ComplexConstructions.Util.ConstructSolution(false, false, offsetFromStartElement, offsetFromEndElement, firstElement, target);
		}

		/// <summary>
		/// Keeps the ahead transition at its defined length and radius and lets the central radius
		/// float. The transition sweeps length / radius radians from the ahead foot, so length 50
		/// and radius 200 give 0.25 rad. The tangent at its end is run to the back offset, and the
		/// central arc fills the corner formed at that cut. Both arcs are then reversed to run from
		/// back to ahead.
		/// </summary>
		protected LinearElement ConstructTarget2RA(DPoint3d startPoint)
		{
			// find the foot of the perpendicular to the plane element from the start point
			DPoint3d tanPoint = offsetFromStartElement.ProjectPointOnPerpendicular(startPoint).Coordinates;
			DPoint3d targetPoint = offsetFromEndElement.ProjectPointOnPerpendicular(startPoint).Coordinates;
			double startFlow = offsetFromEndElement.ProjectPointOnPerpendicular(startPoint).TangentDirection;
			double direction = Math.Sign(offsetFromEndElement.ProjectPointOnPerpendicular(tanPoint).Offset);
			Line line = Line.Create1(targetPoint, tanPoint);
			// spin direction
			Hand spinDirection;
			double bulge = 1.0;
			double sweepProduct = 0.0;
			if (FilletType.Value == FilletMethod.Loop)
			{
				spinDirection = Hand.Clockwise;
				bulge = -1.0;
			}
			else
			{
				spinDirection = Hand.CounterClockwise;
			}

			double transitionRadius = AheadTransitionRadius.Value;
			if (transitionRadius < Precision.OneThousandth)
				return null;

			double targetSpinLength = GetAheadTransitionDefinition().GetCurveLength();

			// determine distance to new point
			DPoint3d newPoint = line.GetPointAtDistanceOffset(transitionRadius, 0.0).PointOnExtension;
			double distance = transitionRadius;

			// determine circular element
			double transitonDirection = targetSpinLength/distance;

			// find foot from target to transition element, transition element flow
			startFlow += (direction) * (Math.PI / 2);

			CircularArc firstElement = CircularArc.Create12(targetPoint, distance, startFlow, transitonDirection, spinDirection);

			// find 2nd transition element from back spiral tangent intersect to start point
			DPoint3d end = firstElement.EndPoint.Coordinates;
			double flow = firstElement.EndPoint.TangentDirection;
			LinearIntersectionCollection intersections2 = (Line.Create4(end, firstElement.EndPoint.TangentDirection)).Intersect(offsetFromStartElement);
			// Only the first cut of the end tangent with the back offset is used; it is the corner
			// the central arc must fill.
			DPoint3d tangentTarget = intersections2.Item(0).PointOn1.Coordinates;
			double tangentDistance = intersections2.Item(0).PointOn1.DistanceAlong;
			CircularArc secondElement = null;
			int FAbort = 0;
			double offsetError = 1.0;
			double distEnd = BCMath.Distance2d(end.X, end.Y, tangentTarget.X, tangentTarget.Y);
			double angle = Math.Abs(BCMath.AngleBetweenDirections(flow, offsetFromStartElement.EndPoint.TangentDirection));
			// The central arc's radius is the tangent length d times tan(a / 2), and its bulge is
			// pi - a. With d = 100 and a = 60 degrees, that gives radius 57.7 and bulge 120
			// degrees. If the arc's end lies more than 0.5 from the back offset, a becomes its
			// supplement, 120 degrees, giving radius 173.2 and bulge 60 degrees. After two misses
			// the loop stops and keeps the second arc.
			while (offsetError > .5 && FAbort < 2)
			{
				double transition1Radius = Math.Abs(distEnd * Math.Tan(angle/2.0));
				double transition2Bulge = Math.PI - angle;
				
				// When the cut lies less than Precision.OneHundredMillion along the back offset,
				// the bulge is replaced by 2 pi minus the bulge.
				if (tangentDistance < Precision.OneHundredMillion)
					transition2Bulge = (2.0 * Math.PI) - transition2Bulge;

				secondElement = CircularArc.Create12(end, transition1Radius,
													flow - ((bulge) * (Math.PI / 2)),
													Math.Abs(transition2Bulge),
													spinDirection);

				sweepProduct = firstElement.SweepAngle * secondElement.SweepAngle;

				offsetError = Math.Abs(offsetFromStartElement.ProjectPointOnPerpendicular(secondElement.EndPoint.Coordinates).Offset);
				if (offsetError > .5)
				{
					FAbort++;
					angle = Math.PI - angle;
				}

			}

			secondElement.Reverse();
			firstElement.Reverse();

			// Rejects arcs that curve opposite ways, and clockwise central arcs that sweep more
			// than pi after the reversal.
			if ((sweepProduct < 0) ||
				((spinDirection == Hand.Clockwise) && Math.Abs(secondElement.SweepAngle) > Math.PI))
				return null;

			return ComplexConstructions.Util.ConstructSolution(false, false, offsetFromStartElement, offsetFromEndElement, secondElement, firstElement);
		}

		/// <summary>
		/// Back-side mirror of ConstructTarget2RA. The back transition, with sweep length / radius,
		/// starts at the back foot, its end tangent is cut with the ahead offset, and the central
		/// arc fills that corner with the same angle-then-supplement retry. The arcs already run
		/// from back to ahead, so nothing is reversed, and counterclockwise central arcs sweeping
		/// more than pi are rejected.
		/// </summary>
		protected LinearElement ConstructTarget2RB(DPoint3d startPoint)
		{
			// find the foot of the perpendicular to the plane element from the start point
			DPoint3d tanPoint = offsetFromStartElement.ProjectPointOnPerpendicular(startPoint).Coordinates;
			DPoint3d targetPoint = offsetFromEndElement.ProjectPointOnPerpendicular(startPoint).Coordinates;
			double startFlow = offsetFromStartElement.ProjectPointOnPerpendicular(startPoint).TangentDirection;
			double direction = Math.Sign(offsetFromStartElement.ProjectPointOnPerpendicular(targetPoint).Offset);
			Line line = Line.Create1(tanPoint, targetPoint);

			// spin direction
			Hand spinDirection;
			double bulge = 1.0;
			double sweepProduct = 0.0;
			if (FilletType.Value == FilletMethod.Loop)
			{
				spinDirection = Hand.CounterClockwise;
				bulge = -1.0;
			}
			else
			{
				spinDirection = Hand.Clockwise;
			}

			double transitionRadius = BackTransitionRadius.Value;
			if (transitionRadius < Precision.OneThousandth)
				return null;

			double targetSpinLength = GetBackTransitionDefinition().GetCurveLength();

			// determine distance to new point
			DPoint3d newPoint = line.GetPointAtDistanceOffset(transitionRadius, 0.0).PointOnExtension;
			double distance = transitionRadius;

			// determine circular element
			double transitonDirection = targetSpinLength / distance;

			// find foot from target to transition element, transition element flow
			startFlow += (direction) * (Math.PI / 2);

			CircularArc firstElement = CircularArc.Create12(tanPoint, distance, startFlow, transitonDirection, spinDirection);

			// find 2nd transition element from back spiral tangent intersect to end point
			DPoint3d end = firstElement.EndPoint.Coordinates;
			double flow = firstElement.EndPoint.TangentDirection;
			LinearIntersectionCollection intersections2 = (Line.Create4(end, firstElement.EndPoint.TangentDirection)).Intersect(offsetFromEndElement);
			DPoint3d tangentTarget = intersections2.Item(0).PointOn1.Coordinates;
			double tangentDistance = intersections2.Item(0).PointOn1.DistanceAlong;

			CircularArc secondElement = null;
			int FAbort = 0;
			double offsetError = 1.0;
			double distEnd = BCMath.Distance2d(end.X, end.Y, tangentTarget.X, tangentTarget.Y);
			double angle = Math.Abs(BCMath.AngleBetweenDirections(flow, offsetFromEndElement.EndPoint.TangentDirection));
			while (offsetError > .5 && FAbort < 2)
			{
				double transition1Radius = Math.Abs(distEnd * Math.Tan(angle/2.0));
				double transition2Bulge = Math.PI - (angle);

				if (tangentDistance < Precision.OneHundredMillion)
					transition2Bulge = (2.0 * Math.PI) - transition2Bulge;

				secondElement = CircularArc.Create12(end, transition1Radius,
													flow + ((bulge) * (Math.PI / 2)), 
													Math.Abs(transition2Bulge),
													spinDirection);

				sweepProduct = secondElement.SweepAngle * firstElement.SweepAngle;

				offsetError = Math.Abs(offsetFromEndElement.ProjectPointOnPerpendicular(secondElement.EndPoint.Coordinates).Offset);
				if (offsetError > .5)
				{
					FAbort++;
					angle = Math.PI - (angle);
				}
			}
			if (sweepProduct < 0 ||
				(spinDirection == Hand.CounterClockwise) && Math.Abs(secondElement.SweepAngle) > Math.PI)
				return null;

			return ComplexConstructions.Util.ConstructSolution(false, false, offsetFromStartElement, offsetFromEndElement,
											firstElement, secondElement);
		}

		/// <summary>
		/// Keeps both transitions and floats the central radius. The back transition is laid from
		/// the back foot as in ConstructTarget2RB. The ahead transition is built by Create1 around
		/// a point taken at the ahead radius along the line from the ahead foot to the back foot.
		/// Its end's distance from the ahead offset sets two parallel copies of the ahead offset at
		/// plus and minus that distance. A line from the back transition's end along the bisected
		/// flow change is cut with both copies; the nearer cut places the third arc, and the
		/// central arc joins the back transition's end to the third arc's start.
		/// </summary>
		protected LinearElement ConstructTarget3(DPoint3d startPoint)
		{
			// find the foot of the perpendicular to the plane element from the start point
			DPoint3d tanPoint = offsetFromStartElement.ProjectPointOnPerpendicular(startPoint).Coordinates;
			DPoint3d targetPoint = offsetFromEndElement.ProjectPointOnPerpendicular(startPoint).Coordinates;
			double startFlow = offsetFromStartElement.ProjectPointOnPerpendicular(startPoint).TangentDirection;
			double direction = Math.Sign(offsetFromStartElement.ProjectPointOnPerpendicular(targetPoint).Offset);
			Line line = Line.Create1(tanPoint, targetPoint);

			// spin direction
			Hand spinDirection;
			double bulge = 1.0;
			if (FilletType.Value == FilletMethod.Loop)
			{
				spinDirection = Hand.CounterClockwise;
				bulge = -1.0;
			}
			else
				spinDirection = Hand.Clockwise;

			double transitionRadius = BackTransitionRadius.Value;
			if (transitionRadius < Precision.OneThousandth)
				return null;

			double targetSpinLength = GetBackTransitionDefinition().GetCurveLength();

			// determine distance to new point
			DPoint3d newPoint = line.GetPointAtDistanceOffset(transitionRadius, 0.0).PointOnExtension;
			double distance = transitionRadius;

			// determine circular element
			double transitonDirection = targetSpinLength / distance;

			// find foot from target to transition element, transition element flow
			startFlow += (direction) * (Math.PI / 2);

			CircularArc firstElement = CircularArc.Create12(tanPoint, distance, startFlow, transitonDirection, spinDirection);

			// find 2nd transition element from back spiral tangent intersect to end point
			DPoint3d end = firstElement.EndPoint.Coordinates;
			double flow = firstElement.EndPoint.TangentDirection;
			double startOffset = offsetFromStartElement.ProjectPointOnPerpendicular(end).Offset;

			line = Line.Create1(targetPoint, tanPoint);

			double transitionRadius2 = AheadTransitionRadius.Value;
			if (transitionRadius2 < Precision.OneThousandth)
				return null;

			double targetSpinLength2 = GetAheadTransitionDefinition().GetCurveLength();

			// determine distance to new point
			DPoint3d newPoint2 = line.GetPointAtDistanceOffset(transitionRadius2, 0.0).PointOnExtension;
			double direction2 = BCMath.Direction2d(newPoint2.X, newPoint2.Y, targetPoint.X, targetPoint.Y);

			// determine circular element
			double transitonDirection2 = (bulge * targetSpinLength2) / transitionRadius2;

			// The sweep carries bulge, so for Loop the ahead transition turns the other way.
			CircularArc transition2 = CircularArc.Create1(newPoint2, transitionRadius2, direction2, transitonDirection2);

			// find flow change in spiral
			DPoint3d endTransitioinPoint = transition2.EndPoint.Coordinates;
			double flow2 = transition2.EndPoint.TangentDirection;
			double targetOffset = Math.Abs(offsetFromEndElement.ProjectPointOnPerpendicular(endTransitioinPoint).Offset);
			// flowInverseChange is the turn between the two transition ends. With flow 0.2 rad and
			// flow2 1.0 rad it is 0.8, and the bisector below points at 0.2 + 0.4 + pi/2, about
			// 2.17 rad.
			double flowInverseChange = flow2 - flow;

			// determine line at 1/2 inverse flow change to find intersection with back offset element
			double bisectDirection = flow + 0.5 * flowInverseChange + (Math.PI / 2.0);
			line = Line.Create4(end, bisectDirection);

			// find back and front offset pillows
			LinearElement outArc = offsetFromEndElement.GetOffsetElement(targetOffset);
		    LinearElement inArc = offsetFromEndElement.GetOffsetElement(-targetOffset);

			// find the intersections with both lines
			LinearIntersectionCollection intersectionsOut = line.Intersect(outArc);
			LinearIntersectionCollection intersectionsIn = line.Intersect(inArc);

			// Both copies must be cut, otherwise there is no place to put the third arc.
			if (intersectionsOut.Count == 0 || intersectionsIn.Count == 0 )
				return null;

			// sideVariable is the one to be compared
			// used for curve center point
			DPoint3d outIntersect = intersectionsOut.Item(0).PointOn1.Coordinates;
			DPoint3d inIntersect = intersectionsIn.Item(0).PointOn1.Coordinates;

			// determine the distance from the transition element end to each of the line intersects
			double distOut = BCMath.Distance2d(end.X, end.Y, outIntersect.X, outIntersect.Y);
			double distIn = BCMath.Distance2d(end.X, end.Y, inIntersect.X, inIntersect.Y);

			// determine which point is closest
			DPoint3d useIntersect = outIntersect;

			// The cut nearer the back transition's end wins; a tie keeps the outer copy.
			if (distOut > distIn)
				useIntersect = inIntersect;

			// compute third element
			CircularArc thirdElement = CircularArc.Create12(useIntersect, transitionRadius2, (flow2 - ((bulge) * (Math.PI / 2.0))),
															Math.Abs(transitonDirection2), spinDirection);

			// construct complex
			CircularArc central = CircularArc.Create15(end, thirdElement.StartPoint.Coordinates, flow);
		 	return ComplexConstructions.Util.ConstructSolution(false, false, offsetFromStartElement, offsetFromEndElement,
										firstElement, central, thirdElement);
		}

		/// <summary>
		/// Places the ahead transition with fixed radii. The back transition is laid from the back
		/// foot, and a point offset by Radius from its end, on the side given by bulge, serves as
		/// the central circle's center O. Candidate centers C of the third arc lie on the ahead
		/// offset shifted by plus or minus the ahead radius R2, so a circle of radius R2 at C
		/// touches the ahead offset. They also lie at distance R2 - Radius from O, so when R2
		/// exceeds Radius that circle touches the central circle from inside.
		/// </summary>
		protected LinearElement ConstructTarget3A(DPoint3d startPoint)
		{
			// find the foot of the perpendicular to the plane element from the start point
			DPoint3d[] targetPoints = null;
			DPoint3d tanPoint = DPoint3d.Zero;
			DPoint3d end2 = DPoint3d.Zero;
			DPoint3d targetPoint = DPoint3d.Zero;
			double direction = 0;
			DPoint3d tanPoint2 = offsetFromStartElement.ProjectPointOnPerpendicular(startPoint).Coordinates;
			DPoint3d targetPoint2 = offsetFromEndElement.ProjectPointOnPerpendicular(startPoint).Coordinates;
			double startFlow = offsetFromStartElement.ProjectPointOnPerpendicular(startPoint).TangentDirection;
			double direction2 = Math.Sign(offsetFromStartElement.ProjectPointOnPerpendicular(targetPoint2).Offset);
			Line line = Line.Create1(tanPoint2, targetPoint2);

			// spin direction
			Hand spinDirection;
			double bulge = 1.0;
			if (FilletType.Value == FilletMethod.Loop)
			{
				spinDirection = Hand.CounterClockwise;
				bulge = -1.0;
			}
			else
				spinDirection = Hand.Clockwise;


			// Initial transition element offset from tangent point
			double transitionRadius = BackTransitionRadius.Value;
			if (transitionRadius < Precision.OneThousandth)
				return null;

			// claculate curve length
			double targetSpinLength = GetBackTransitionDefinition().GetCurveLength();

			// determine distance to new point
			DPoint3d newPoint = line.GetPointAtDistanceOffset(transitionRadius, 0.0).PointOnExtension;
			double distance = transitionRadius;

			// determine circular element
			double transitionDirection = targetSpinLength / distance;

			// find foot from target to transition element, transition element flow
			startFlow += (direction2) * (Math.PI / 2);
			CircularArc firstElement = CircularArc.Create12(tanPoint2, distance, startFlow, transitionDirection, spinDirection);

			DPoint3d end = firstElement.EndPoint.Coordinates;
			double flow = firstElement.EndPoint.TangentDirection;
			double startOffset = offsetFromStartElement.ProjectPointOnPerpendicular(end).Offset;

			// Radii intersect line
			// compute target point on spiral from spiral start, use direction for step perp point on line
			double transitionRadius2 = AheadTransitionRadius.Value;
			if (transitionRadius2 < Precision.OneThousandth)
				return null;

			// determine transition element
			DPoint3d newPoint2 = firstElement.GetPointAtDistanceOffset(firstElement.Length, bulge * Radius.Value).Coordinates;

			// find back and front offset pillows
			double targetOffset = transitionRadius2;
			LinearElement outArcBack = offsetFromEndElement.GetOffsetElement(targetOffset);
			LinearElement inArcBack = offsetFromEndElement.GetOffsetElement(-targetOffset);

			CircularArc perpArc = CircularArc.Create1(newPoint2, targetOffset - Radius.Value, 0, 2.0 * Math.PI);
			LinearIntersectionCollection intersectionOuterBack = outArcBack.Intersect(perpArc);

			if (intersectionOuterBack.Count > 0)
			{
				targetPoints = new DPoint3d[intersectionOuterBack.Count];
				int posCtr = 0;
				foreach (LinearIntersection lInt in intersectionOuterBack)
					targetPoints[posCtr++] = lInt.PointOn1.Coordinates;
			}

			LinearIntersectionCollection intersectionInnerBack = inArcBack.Intersect(perpArc);

			// When the inner copy has cuts, its points replace those from the outer copy rather
			// than being added to them.
			if (intersectionInnerBack.Count > 0)
			{
				targetPoints = new DPoint3d[intersectionInnerBack.Count];
				int posCtr = 0;
				foreach (LinearIntersection lInt in intersectionInnerBack)
					targetPoints[posCtr++] = lInt.PointOn1.Coordinates;
			}
			if (intersectionOuterBack.Count == 0 && intersectionInnerBack.Count == 0)
				return null;

			foreach (DPoint3d point in targetPoints)
			{
				tanPoint = point;
				direction = BCMath.Direction2d(tanPoint.X, tanPoint.Y, newPoint2.X, newPoint2.Y);
				// Walking R2 from C toward O ends Radius past O, on the central circle, where the
				// third arc starts. The third arc then runs from there to C's foot on the ahead
				// offset.
				DPoint3d transition2Point = Line.Create2(tanPoint, direction, transitionRadius2).EndPoint.Coordinates;
				targetPoint = offsetFromEndElement.ProjectPointOnPerpendicular(tanPoint).Coordinates;

				// determine transition element
				CircularArc thirdArc = CircularArc.Create4(transition2Point, targetPoint, transitionRadius2, spinDirection);

				// construct central curve
				CircularArc central = CircularArc.Create4(end, thirdArc.StartPoint.Coordinates, Radius.Value, spinDirection);
				// Candidates are tried in intersection order, and the first whose joint directions
				// agree within Precision.OneHundredth is assembled. If none agree, the builder
				// returns null.
				if (Math.Abs(central.EndPoint.TangentDirection - thirdArc.StartPoint.TangentDirection) < Precision.OneHundredth)
				{
					// construct complex
					return  ComplexConstructions.Util.ConstructSolution(false, false, offsetFromStartElement, offsetFromEndElement, 
								firstElement, central, thirdArc);
				}
			}

			return null;
		}

		/// <summary>
		/// Ahead-side mirror of ConstructTarget3A. The ahead transition starts at the ahead foot,
		/// the central center is offset by -bulge * Radius, and candidate centers lie on the back
		/// offset shifted by the back radius. The matching triple is reversed and passed as third,
		/// central, first, so the result runs from back to ahead.
		/// </summary>
		protected LinearElement ConstructTarget3B(DPoint3d startPoint)
		{
			// find the foot of the perpendicular to the plane element from the start point
			DPoint3d[] targetPoints = null;
			DPoint3d tanPoint = DPoint3d.Zero;
			DPoint3d end2 = DPoint3d.Zero;
			DPoint3d targetPoint = DPoint3d.Zero;
			double direction = 0;
			DPoint3d tanPoint2 = offsetFromStartElement.ProjectPointOnPerpendicular(startPoint).Coordinates;
			DPoint3d targetPoint2 = offsetFromEndElement.ProjectPointOnPerpendicular(startPoint).Coordinates;
			double startFlow = offsetFromEndElement.ProjectPointOnPerpendicular(startPoint).TangentDirection;
			double direction2 = Math.Sign(offsetFromEndElement.ProjectPointOnPerpendicular(tanPoint2).Offset);
			Line line = Line.Create1(targetPoint2, tanPoint2);

			// spin direction
			Hand spinDirection;
			double bulge = 1.0;
			if (FilletType.Value == FilletMethod.Loop)
			{
				spinDirection = Hand.Clockwise;
				bulge = -1.0;
			}
			else
				spinDirection = Hand.CounterClockwise;

			// Initial transition element offset from tangent point
			double transitionRadius = AheadTransitionRadius.Value;

			// claculate curve length
			double targetSpinLength = GetAheadTransitionDefinition().GetCurveLength();

			// determine distance to new point
			DPoint3d newPoint = line.GetPointAtDistanceOffset(transitionRadius, 0.0).PointOnExtension;

			// determine circular element
			double transitionDirection = targetSpinLength / transitionRadius;

			// find foot from target to transition element, transition element flow
			startFlow += (direction2) * (Math.PI / 2);
			CircularArc firstElement = CircularArc.Create12(targetPoint2, transitionRadius, startFlow, transitionDirection, spinDirection);

			DPoint3d end = firstElement.EndPoint.Coordinates;
			double flow = firstElement.EndPoint.TangentDirection;
			double startOffset = offsetFromStartElement.ProjectPointOnPerpendicular(end).Offset;

			double transitionRadius2 = BackTransitionRadius.Value;
			if (transitionRadius2 < Precision.OneThousandth)
				return null;

			// determine transition element
			DPoint3d newPoint2 = firstElement.GetPointAtDistanceOffset(firstElement.Length, -bulge * Radius.Value).Coordinates;

			// find back and front offset pillows
			LinearElement outArcAhead = offsetFromStartElement.GetOffsetElement(transitionRadius2);
			LinearElement inArcAhead = offsetFromStartElement.GetOffsetElement(-transitionRadius2);

			CircularArc perpArc = CircularArc.Create1(newPoint2, transitionRadius2 - Radius.Value, 0, 2.0 * Math.PI);
			LinearIntersectionCollection intersectionOuterAhead = outArcAhead.Intersect(perpArc);

			if (intersectionOuterAhead.Count > 0)
			{
				targetPoints = new DPoint3d[intersectionOuterAhead.Count];
				int posCtr = 0;
				foreach (LinearIntersection lInt in intersectionOuterAhead)
					targetPoints[posCtr++] = lInt.PointOn1.Coordinates;
			}

			LinearIntersectionCollection intersectionInnerAhead = inArcAhead.Intersect(perpArc);

			if (intersectionInnerAhead.Count > 0)
			{
				targetPoints = new DPoint3d[intersectionInnerAhead.Count];
				int posCtr = 0;
				foreach (LinearIntersection lInt in intersectionInnerAhead)
					targetPoints[posCtr++] = lInt.PointOn1.Coordinates;
			}
			if (intersectionOuterAhead.Count == 0 && intersectionInnerAhead.Count == 0)
				return null;

			foreach (DPoint3d point in targetPoints)
			{
				tanPoint = point;
				direction = BCMath.Direction2d(tanPoint.X, tanPoint.Y, newPoint2.X, newPoint2.Y);
				DPoint3d transitionPoint = Line.Create2(tanPoint, direction, transitionRadius2).EndPoint.Coordinates;
				targetPoint = offsetFromStartElement.ProjectPointOnPerpendicular(tanPoint).Coordinates;

				// determine transition element
				CircularArc thirdArc = CircularArc.Create4(transitionPoint, targetPoint, transitionRadius2, spinDirection);

				// construct central curve
				CircularArc central = CircularArc.Create4(end, thirdArc.StartPoint.Coordinates, Radius.Value, spinDirection);
				if (Math.Abs(central.EndPoint.TangentDirection - thirdArc.StartPoint.TangentDirection) < Precision.OneHundredth)
				{
					// Reversing all three makes the chain run from the back side to the ahead
					// side, which puts the third arc first.
					thirdArc.Reverse();
					central.Reverse();
					firstElement.Reverse();

					// construct complex
					return ComplexConstructions.Util.ConstructSolution(false, false, offsetFromStartElement, offsetFromEndElement,
								thirdArc, central, firstElement);
				}
			}

			return null;
		}

		/// <summary>
		/// Picks the central arc of a builder's result by its position among the sub-elements,
		/// mirroring the arc order each builder passes to ConstructSolution. Index 0 is used for
		/// SingleArc and for the styles whose transition follows the central arc
		/// (TwoCenterArc_FloatRadiusAhead, TwoCenterArc_FloatAhead). Index 1 is used where a back
		/// transition comes first or there are three parts. A plain CircularArc result is returned
		/// as is, a single-part complex yields that part, and anything else yields null.
		/// </summary>
		protected CircularArc GetBulletCurveGeometry(LinearElement solution, Style style)
		{
			LinearComplex complexCurve = solution as LinearComplex;
			if (complexCurve == null)
			{
				if (solution is CircularArc) return (solution as CircularArc);
				return null;
			}

			LinearElement[] subElements = complexCurve.GetSubLinearElements();
			if (subElements.Length == 1)
				return (subElements[0] as CircularArc);

			switch (style)
			{
				case Style.SingleArc:
					return (subElements[0] as CircularArc);
				case Style.TwoCenterArc_FloatRadiusBack:
					return (subElements[1] as CircularArc);
				case Style.TwoCenterArc_FloatRadiusAhead:
					return (subElements[0] as CircularArc);
				case Style.TwoCenterArc_FloatAhead:
					return (subElements[0] as CircularArc);
				case Style.TwoCenterArc_FloatBack:
					return (subElements[1] as CircularArc);
				case Style.ThreeCenterArc_FloatRadius:
					return (subElements[1] as CircularArc);
				case Style.ThreeCenterArc_FloatAhead:
					return (subElements[1] as CircularArc);
				case Style.ThreeCenterArc_FloatBack:
					return (subElements[1] as CircularArc);
				default:
					return null;
			}
		}

		/// <summary>
		/// The back transition is the first part for the styles that build one on the back side and
		/// for the three-part styles. Single-part and non-complex results have none.
		/// </summary>
		protected CircularArc GetBulletBackTransitionGeometry(LinearElement solution, Style style)
		{
			LinearComplex complexCurve = solution as LinearComplex;
			if (complexCurve == null)
				return null;

			LinearElement[] subElements = complexCurve.GetSubLinearElements();
			if (subElements.Length == 1)
				return null;

			switch (style)
			{
				case Style.SingleArc:
					return null;
				case Style.TwoCenterArc_FloatRadiusBack:
					return (subElements[0] as CircularArc);
				case Style.TwoCenterArc_FloatRadiusAhead:
					return null;
				case Style.TwoCenterArc_FloatAhead:
					return null;
				case Style.TwoCenterArc_FloatBack:
					return (subElements[0] as CircularArc);
				case Style.ThreeCenterArc_FloatRadius:
					return (subElements[0] as CircularArc);
				case Style.ThreeCenterArc_FloatAhead:
					return (subElements[0] as CircularArc);
				case Style.ThreeCenterArc_FloatBack:
					return (subElements[0] as CircularArc);
				default:
					return null;
			}
		}

		/// <summary>
		/// The ahead transition is the last part: index 1 for the two-part ahead styles and index 2
		/// for the three-part styles; every other style gives null.
		/// </summary>
		protected CircularArc GetBulletAheadTransitionGeometry(LinearElement solution, Style style)
		{
			LinearComplex complexCurve = solution as LinearComplex;
			if (complexCurve == null)
				return null;

			LinearElement[] subElements = complexCurve.GetSubLinearElements();
			if (subElements.Length == 1)
				return null;

			switch (style)
			{
				case Style.SingleArc:
					return null;
				case Style.TwoCenterArc_FloatRadiusBack:
					return null ;
				case Style.TwoCenterArc_FloatRadiusAhead:
					return (subElements[1] as CircularArc);
				case Style.TwoCenterArc_FloatAhead:
					return (subElements[1] as CircularArc);
				case Style.TwoCenterArc_FloatBack:
					return null;
				case Style.ThreeCenterArc_FloatRadius:
					return (subElements[2] as CircularArc);
				case Style.ThreeCenterArc_FloatAhead:
					return (subElements[2] as CircularArc);
				case Style.ThreeCenterArc_FloatBack:
					return (subElements[2] as CircularArc);
				default:
					return null;
			}
		}
		
		#endregion Private Methods

		#region ComplexTransitionRule overrides

		/// <summary>
		/// Override to create a fillet via lines, circular arcs and spirals like in cec.
		/// </summary>
		protected override LinearElement ConstructTarget()
		{
			// The offsets are rebuilt first on every call because every path below reads them.
			SetOffsetElements();
			LinearElement results = null;
			Style style = Style.None;
			// The four branches follow which transition definitions are set. In each, a rule with
			// no floating element whose offsets intersect goes to the TLCLT constructor, aimed at
			// the thru point with the current radius and whatever transitions are set, and style
			// stays None. Otherwise a Style is chosen from the floating option and solved by
			// CalculateThruPointSolution.
			if ((BackTransitionDefinitionMethod.Value == TransitionDefinitionMethod.None) &&
				(AheadTransitionDefinitionMethod.Value == TransitionDefinitionMethod.None))
			{
				if (FloatElement.Value == FloatingElement.None)
				{
					LinearIntersectionCollection intersections = offsetFromStartElement.Intersect(offsetFromEndElement);
					if (intersections.Count > 0)
					{
						ComplexConstructions.TLCLTFromAnyToAnyConstructor linearConverter =
							new ComplexConstructions.TLCLTFromAnyToAnyConstructor(offsetFromStartElement, offsetFromEndElement, true);

						linearConverter.NearPoint = ThruPoint.Value;
						linearConverter.Radius = Radius.Value;

						ComplexConstructions.TransitionSector sector = linearConverter.GetNearPointSector();

						// The first argument tells the constructor whether the fillet method is
						// Curve.
						results = linearConverter.GetSolution(FilletType.Value == FilletMethod.Curve, sector);
					}
					else
					{
						style = Style.SingleArc;
						results = CalculateThruPointSolution(style, ThruPoint.Value);
					}
				}
				else
				{
					// With no transitions, any floating option other than None uses the single-arc
					// search.
					style = Style.SingleArc;
					results = CalculateThruPointSolution(style, ThruPoint.Value);
				}
			}
			else if((BackTransitionDefinitionMethod.Value != TransitionDefinitionMethod.None) &&
				    (AheadTransitionDefinitionMethod.Value != TransitionDefinitionMethod.None))
			{
				if (FloatElement.Value == FloatingElement.None)
				{
					LinearIntersectionCollection intersections = offsetFromStartElement.Intersect(offsetFromEndElement);
					if (intersections.Count > 0)
					{
						ComplexConstructions.TLCLTFromAnyToAnyConstructor linearConverter =
							new ComplexConstructions.TLCLTFromAnyToAnyConstructor(offsetFromStartElement, offsetFromEndElement, true);

						linearConverter.NearPoint = ThruPoint.Value;
						linearConverter.Radius = Radius.Value;
						linearConverter.BackTransitionLink = GetBackTransition();
						linearConverter.AheadTransitionLink = GetAheadTransition();

						ComplexConstructions.TransitionSector sector = linearConverter.GetNearPointSector();

						results = linearConverter.GetSolution(FilletType.Value == FilletMethod.Curve, sector);
					}
					else
					{
						style = Style.ThreeCenterArc_FloatRadius;
						results = CalculateThruPointSolution(style, ThruPoint.Value);
					}
				}
				else if (FloatElement.Value == FloatingElement.BackCurve)
				{
					style = Style.ThreeCenterArc_FloatBack;
					results = CalculateThruPointSolution(style, ThruPoint.Value);
				}
				else if (FloatElement.Value == FloatingElement.AheadCurve)
				{
					style = Style.ThreeCenterArc_FloatAhead;
					results = CalculateThruPointSolution(style, ThruPoint.Value);
				}
				else
				{
					// Any floating value other than None, BackCurve or AheadCurve floats the
					// central radius.
					style = Style.ThreeCenterArc_FloatRadius;
					results = CalculateThruPointSolution(style, ThruPoint.Value);
				}
			}
			else if ((BackTransitionDefinitionMethod.Value != TransitionDefinitionMethod.None) &&
				      (AheadTransitionDefinitionMethod.Value == TransitionDefinitionMethod.None))
			{
				if (FloatElement.Value == FloatingElement.None)
				{
					LinearIntersectionCollection intersections = offsetFromStartElement.Intersect(offsetFromEndElement);
					if (intersections.Count > 0)
					{
						ComplexConstructions.TLCLTFromAnyToAnyConstructor linearConverter =
							new ComplexConstructions.TLCLTFromAnyToAnyConstructor(offsetFromStartElement, offsetFromEndElement, true);

						linearConverter.NearPoint = ThruPoint.Value;
						linearConverter.Radius = Radius.Value;
						linearConverter.BackTransitionLink = GetBackTransition();

						ComplexConstructions.TransitionSector sector = linearConverter.GetNearPointSector();

						results = linearConverter.GetSolution(FilletType.Value == FilletMethod.Curve, sector);
					}
					else
					{
						style = Style.TwoCenterArc_FloatRadiusBack;
						results = CalculateThruPointSolution(style, ThruPoint.Value);
					}
				}
				else if (FloatElement.Value == FloatingElement.BackCurve)
				{
					style = Style.TwoCenterArc_FloatBack;
					results = CalculateThruPointSolution(style, ThruPoint.Value);
				}
				else
				{
					// With only a back transition, any floating value other than None or
					// BackCurve, AheadCurve included, floats the radius.
					style = Style.TwoCenterArc_FloatRadiusBack;
					results = CalculateThruPointSolution(style, ThruPoint.Value);
				}
			}
			else if ((BackTransitionDefinitionMethod.Value == TransitionDefinitionMethod.None) &&
				          (AheadTransitionDefinitionMethod.Value != TransitionDefinitionMethod.None))
			{
				if (FloatElement.Value == FloatingElement.None)
				{
					LinearIntersectionCollection intersections = offsetFromStartElement.Intersect(offsetFromEndElement);
					if (intersections.Count > 0)
					{
						ComplexConstructions.TLCLTFromAnyToAnyConstructor linearConverter =
							new ComplexConstructions.TLCLTFromAnyToAnyConstructor(offsetFromStartElement, offsetFromEndElement, true);

						linearConverter.NearPoint = ThruPoint.Value;
						linearConverter.Radius = Radius.Value;
						linearConverter.AheadTransitionLink = GetAheadTransition();

						ComplexConstructions.TransitionSector sector = linearConverter.GetNearPointSector();

						results = linearConverter.GetSolution(FilletType.Value == FilletMethod.Curve, sector);
					}
					else
					{
						style = Style.TwoCenterArc_FloatRadiusAhead;
						results = CalculateThruPointSolution(style, ThruPoint.Value);
					}
				}
				else if (FloatElement.Value == FloatingElement.AheadCurve)
				{
					style = Style.TwoCenterArc_FloatAhead;
					results = CalculateThruPointSolution(style, ThruPoint.Value);
				}
				else
				{
					// With only an ahead transition, any floating value other than None or
					// AheadCurve, BackCurve included, floats the radius.
					style = Style.TwoCenterArc_FloatRadiusAhead;
					results = CalculateThruPointSolution(style, ThruPoint.Value);
				}
			}

			// On success the solved geometry is written back. The central arc's radius replaces
			// Radius, and each existing transition arc sets its entry to the arc's length or
			// absolute sweep, according to that side's definition method. Style None marks the
			// TLCLT path, whose result is read through GetCurveGeometry and its siblings instead
			// of the Bullet index tables.
			if (results != null)
			{
				if (style == Style.None)
					Radius.Value = GetCurveGeometry(results, Radius.Value).Radius;
				else
					Radius.Value = GetBulletCurveGeometry(results, style).Radius;

				LinearElement backTemp = null;
				if (style == Style.None)
					backTemp = GetBackTransitionGeometry(results);
				else
					backTemp = GetBulletBackTransitionGeometry(results, style);

				if (backTemp != null)
				{
					// The entry is cast to DistanceEntry or AngleEntry to match the definition
					// method; any other method leaves the entry untouched.
					if (BackTransitionDefinitionMethod.Value == TransitionDefinitionMethod.CurveLength)
						(BackTransitionEntry as DistanceEntry).Value = (backTemp as CircularArc).Length;
					else if (BackTransitionDefinitionMethod.Value == TransitionDefinitionMethod.CurveDeflection)
						(BackTransitionEntry as AngleEntry).Value = Math.Abs((backTemp as CircularArc).SweepAngle);
				}

				LinearElement aheadTemp = null;
				if (style == Style.None)
					aheadTemp = GetAheadTransitionGeometry(results);
				else
					aheadTemp = GetBulletAheadTransitionGeometry(results, style);

				if (aheadTemp != null)
				{
					if (AheadTransitionDefinitionMethod.Value == TransitionDefinitionMethod.CurveLength)
						(AheadTransitionEntry as DistanceEntry).Value = (aheadTemp as CircularArc).Length;
					else if (AheadTransitionDefinitionMethod.Value == TransitionDefinitionMethod.CurveDeflection)
						(AheadTransitionEntry as AngleEntry).Value = Math.Abs((aheadTemp as CircularArc).SweepAngle);
				}
			} 

			return results;
		}

		#endregion ComplexTransitionRule overrides
		
		/// <summary>
		/// Adds a log entry to the base checks when ThruPoint is null, as on an instance from
		/// Create() whose thru point was never set.
		/// </summary>
		protected override void CheckIntegrity(ModelIntegrityReport report)
		{
			base.CheckIntegrity(report);
			if (ThruPoint == null)
			{
				report.AddLog(true, this, " : Missing ThruPoint.");
			}
		}
	}
}
