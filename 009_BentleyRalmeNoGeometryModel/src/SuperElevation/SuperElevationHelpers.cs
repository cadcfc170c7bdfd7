/*
 * Provides the static routines that turn roadway super elevation data into transitions,
 * constraints and corridor links. Lane data flows from GetLanesInfo into RunEngine, which groups
 * adjacent lanes, splits the base horizontal into curve sets with GetCurveSets and passes both to
 * the calculator. AddSuperConstraints ties the transitions of one lane together and, through
 * AddConstraintsToOtherLanes and ConstrainHighLowSide, ties them to the matching transitions of
 * the other lanes. BuildCorridorAssociation pairs each super elevation control line with two
 * template points by station range, and AssociateSuperToCorridor turns those rows into point
 * controls, reading the static m_pivotGap that the last BuildCorridorAssociation call computed.
 * The remaining members handle projection between linear elements, slope and distance
 * intersections, import-file parsing, unit conversion, message output and an XML log writer.
 */
using System;
using System.Collections.Generic;

using Bentley.GeometryNET;
using Bentley.GeometryNET.Common;

using Bentley.RalmeNo;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.RuleManagement;

using System.Xml;
using Bentley.ECPersistence;
using Bentley.Exceptions;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using System.Collections;
using System.Globalization;
using System.IO;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
	//***************************************************************************                               
	//***************************************************************************                               
	public class SuperElevationHelpers
	{			
		/// <summary>
		/// Half-width of the gap left on each side of a pivot swap station when
		/// BuildCorridorAssociation splits a control line into station ranges.
		/// BuildCorridorAssociation resets it from the station-precision setting and multiplies it
		/// by MasterUnitsToMeters. AssociateSuperToCorridor uses it as the minimum clipped range
		/// length, so it sees whatever value the last BuildCorridorAssociation call left, or 0.0005
		/// if none has run.
		/// </summary>
		private static double m_pivotGap = 0.0005;
		
		//***************************************************************************
		public struct LaneInfo
		{
			/// <summary>
			/// LaneInfo is a value type. Reading an entry out of a List&lt;LaneInfo&gt; yields a
			/// copy, so setters called on that copy (InsideEdgeOffset, Pivot and the others) do not
			/// change the stored entry. The two edge elements are the base horizontal offset by the
			/// two stored offsets, as built in GetLanesInfo.
			/// </summary>
			private LinearElement	m_outsideEdge;
			private double			m_outsideEdgeoffset;
			private double			m_width;
			private LinearElement	m_insideEdge;
			private double			m_insideEdgeoffset;
			private double			m_normalCrossSlope;
			private Side			m_side;
			private string			m_name;
			private PivotEdgeType	m_pivot;
			
			//***************************************************************************
			public LaneInfo ( LinearElement outsideEdge, double outsideEdgeoffset, double width, LinearElement insideEdge, double insideEdgeoffset, double normalCrossSlope, Side side, string name )
			{
				m_outsideEdge		= outsideEdge;
				m_outsideEdgeoffset = outsideEdgeoffset;
				m_width				= width;
				m_insideEdge		= insideEdge;
				m_insideEdgeoffset	= insideEdgeoffset;
				m_normalCrossSlope  = normalCrossSlope;
				m_side				= side;
				m_name				= name;
				// A Left lane defaults to pivoting on its RightEdge, and every other Side value
				// gets LeftEdge. Pivot can override this afterwards.
				m_pivot				= side == Side.Left ? PivotEdgeType.RightEdge : PivotEdgeType.LeftEdge;
			}
			
			//***************************************************************************
			public LaneInfo ( LaneInfo laneInfo )
			{
				// Copies all nine fields, including the pivot, so an overridden Pivot survives the
				// copy. The LinearElement fields copy references, so both instances share the same
				// edge objects.
				m_outsideEdge		= laneInfo.m_outsideEdge;
				m_outsideEdgeoffset = laneInfo.m_outsideEdgeoffset;
				m_width				= laneInfo.m_width;
				m_insideEdge		= laneInfo.m_insideEdge;
				m_insideEdgeoffset	= laneInfo.m_insideEdgeoffset;
				m_normalCrossSlope  = laneInfo.m_normalCrossSlope;
				m_side				= laneInfo.m_side;
				m_name				= laneInfo.m_name;
				m_pivot				= laneInfo.m_pivot;
			}
			
			//***************************************************************************
			public double Width
			{
				get { return m_width; }
			}
			
			//***************************************************************************
			public double InsideEdgeOffset
			{
				get { return m_insideEdgeoffset; }
				set { m_insideEdgeoffset = value; }
			}
			
			//***************************************************************************
			public double OutsideEdgeOffset
			{
				get { return m_outsideEdgeoffset; }
				set { m_outsideEdgeoffset = value; }
			}
			
			//***************************************************************************
			public LinearElement InsideEdge
			{
				get { return m_insideEdge; }
			}

			//***************************************************************************
			public LinearElement OutsideEdge
			{
				get { return m_outsideEdge; }
			}
			
			//***************************************************************************
			public double NormalCrossSlope
			{
				get { return m_normalCrossSlope; }
				set { m_normalCrossSlope = value; }
			}
			
			//***************************************************************************
			public Side Side
			{
				get { return m_side; }
				set { m_side = value; }
			}
			
			//***************************************************************************
			public string Name
			{
				get { return m_name; }
			}
			
			//***************************************************************************
			public PivotEdgeType Pivot
			{
				get { return m_pivot; }
				set { m_pivot = value; }
			}
			
			//***********************************************************************
			public class LeftSorter : IComparer<LaneInfo>
			{	
				public int Compare(SuperElevationHelpers.LaneInfo a, SuperElevationHelpers.LaneInfo b )
				{            
					// Sorts descending by outside offset: -3.6 comes before -7.2, and 7.2 comes
					// before 3.6. GetLanesInfo uses this order for the left list, and
					// AddSuperConstraints uses it to bring the largest-offset right lane to index
					// 0.
					return b.OutsideEdgeOffset.CompareTo ( a.OutsideEdgeOffset );
				}
			}

			//*********************************************************************** 
			public class RightSorter : IComparer<LaneInfo>
			{	
				public int Compare(SuperElevationHelpers.LaneInfo a, SuperElevationHelpers.LaneInfo b )
				{            
					// Sorts ascending by outside offset: -7.2 comes before -3.6. GetLanesInfo uses
					// this order for the right list, and AddSuperConstraints uses it to bring the
					// most negative left lane to index 0.
					return a.OutsideEdgeOffset.CompareTo ( b.OutsideEdgeOffset );
				}
			}
		};
		
		//***************************************************************************                               
		private static void GetLinearElements ( LinearElement element, ref List<LinearElement> elementList )
		{
			// Flattens depth-first into leaf elements, keeping the order in which
			// GetSubLinearElements returns them, so nested complexes are expanded in place. A null
			// element adds nothing, and the list is appended to rather than cleared.
			if ( element != null )
			{
				if ( element is LinearComplex )
				{
					foreach ( LinearElement subElement in (element as LinearComplex).GetSubLinearElements() )
					{
						if ( subElement is LinearComplex )
							GetLinearElements ( subElement, ref elementList );
						else
							elementList.Add ( subElement );
					}
				}
				else
				{
					elementList.Add ( element );
				}
			}
		}
		
		//***************************************************************************                               
		private static bool IsColinearAndCoincident ( LinearElement element1, LinearElement element2 )
		{
			// Continuity test used by IsSameCurveSet. The first element must end where the second
			// starts and have the same tangent there, each checked with
			// ComparisonHelpers.PointsNearEqual. A gap or a kink keeps the two elements in
			// separate curve sets.
			return ( ComparisonHelpers.PointsNearEqual ( element1.EndPoint.Coordinates, element2.StartPoint.Coordinates ) && 
					 ComparisonHelpers.PointsNearEqual ( element1.EndPoint.Tangent, element2.StartPoint.Tangent ) );
		}
		
		//***************************************************************************                               
		private static bool IsSameCurveSet ( LinearElement element1, LinearElement element2 )
		{
			// Verify rotationals match.
			if ( element1 != null && element2 != null )
			{
				// Only CircularArc and Spiral pairs can join a set, and only when both sweep
				// angles have the same Math.Sign and IsColinearAndCoincident holds. A Line, a
				// BSpline, any other type or a null on either side gives false. A zero sweep
				// matches only another zero sweep.
				if ( element1 is CircularArc )
				{
					CircularArc arc1 = element1 as CircularArc;
					
					if ( element2 is CircularArc )
					{
						CircularArc arc2 = element2 as CircularArc;
						
						if ( Math.Sign ( arc1.SweepAngle ) == Math.Sign ( arc2.SweepAngle ) &&
							 IsColinearAndCoincident ( element1, element2 ) )
							return true;
					}
					else if ( element2 is Spiral )
					{
						Spiral spiral2 = element2 as Spiral;
						
						if ( Math.Sign ( arc1.SweepAngle ) == Math.Sign ( spiral2.SweepAngle ) &&
							 IsColinearAndCoincident ( element1, element2 ) )
							return true;
					}
				}
				else if ( element1 is Spiral )
				{
					Spiral spiral1 = element1 as Spiral;
					
					if ( element2 is CircularArc )
					{
						CircularArc arc2 = element2 as CircularArc;
						
						if ( Math.Sign ( spiral1.SweepAngle ) == Math.Sign ( arc2.SweepAngle ) &&
							 IsColinearAndCoincident ( element1, element2 ) )
							return true;
					}
					else if ( element2 is Spiral )
					{
						Spiral spiral2 = element2 as Spiral;
						
						if ( Math.Sign ( spiral1.SweepAngle ) == Math.Sign ( spiral2.SweepAngle ) &&
							 IsColinearAndCoincident ( element1, element2 ) )
							return true;
					}
				}
			}

			return false;
		}
		
		//***************************************************************************                               
		public enum ConstraintType { Distance, Slope };
		
		//***************************************************************************                               
		public class TemplatePointSorter : IComparer<TemplatePoint>
		{	
			public int Compare(TemplatePoint p1, TemplatePoint p2)
			{            
				// Equal X values normally compare as equal. At a shared non-zero X, a point with
				// SuperelvationFlag 1 and one with flag 3 are ordered so that in ascending order
				// the flag-1 point falls on the side nearer X = 0. Example: both at -3.6 sort as
				// flag 3 then flag 1, while both at 3.6 sort as flag 1 then flag 3. Points at X =
				// 0, and other flag pairs, use plain X order.
				if ( p1.X == p2.X && p1.X != 0.0 )
				{
					if ( p1.SuperelvationFlag == 1 && p2.SuperelvationFlag == 3 )
					{
						return p1.X < 0.0 ? 1 : -1;
					}
					else if ( p1.SuperelvationFlag == 3 && p2.SuperelvationFlag == 1 )
					{
						return p1.X < 0.0 ? -1 : 1;
					}
				}

				return p1.X.CompareTo ( p2.X );
			}
		}		
		
		//***************************************************************************                               
		public static bool CheckSuperPoints ( List<TemplatePoint> points )
		{
			// Only the number of flag-1 points decides the result. Fewer than two, including an
			// empty list, outputs the localized "InsufficientSuperPoints" text through
			// ShowErrorMessage and returns false.
			bool wellFormed		= true;
			int startSuperInCount= 0;
			int endSuperOutCount = 0;
			
			foreach ( TemplatePoint point in points )
			{
				if ( point.SuperelvationFlag == 1 )
				{
					//Inner Edge of Pavement
					endSuperOutCount++;
				}
				else if ( point.SuperelvationFlag == 2 )
				{
					//Outer Edge of Pavement
					startSuperInCount++;
				}
			}
			
			if ( endSuperOutCount < 2 )
			{
				string Error;
				Error = StringLocalizer.Instance.GetLocalizedString ( "InsufficientSuperPoints" );
				ShowErrorMessage ( Error, Error, false );
				wellFormed = false;
			}

			return wellFormed;
		}		
		
		//***************************************************************************                               
		// Called by CalculatorBatchCorridor when calcuation is to be written to a file.
		// Write lines to tmp file, from those lines, create a parameter file to send
		// to an API that can translate uor's to meters.  Call stand-alone batch corridor (CLN)
		// from external applications.
		public static string CreateParameterFile ( IObjectTracker objectSpace, List<SuperElevationSectionNamedEntity> list ) 
		{
			string key	  = string.Empty;

			// A null or empty list writes nothing and returns string.Empty. Otherwise the file
			// SuperParameters.tmp in Path.GetTempPath() is overwritten (append is false) and its
			// full path is returned, so every call reuses the same path.
			if ( list != null && list.Count > 0 )
			{
				key			= Path.Combine ( Path.GetTempPath(), "SuperParameters.tmp" );
				
				using ( StreamWriter sw = new StreamWriter ( key, false ) )
				{	
					for ( int i=0; i<list.Count; i++ )
					{
						// Objects the tracker has no key for are skipped along with their
						// separator. Keys are written ten per line: after every tenth list
						// position a line break is written, otherwise a "|" when more entries
						// follow. With 12 entries the output is k1|...|k10, a line break, then
						// k11|k12. The count uses list positions, so a skipped object still
						// advances it.
						ObjectKey objectKey = objectSpace.GetObjectKey ( list[i] );

						if ( objectKey != null )
						{
							sw.Write ( objectKey );
							
							if ( (i+1)%10 == 0 )
								sw.WriteLine();
							else if ( i+1 < list.Count )
								sw.Write ( "|" );
						}
					}
				}
			}
			
			return key;
		}		
		
		//***************************************************************************                               
		public static LinearIntersection FindVectorSlopeCrossSlopeIntersection ( double baseLength, double crossSlope, 
			double distance1, double crossSlope1, 
			double distance2, double crossSlope2 )
		{
			// Works in a plane where X is distance and Y is cross slope. The target is the
			// horizontal segment Y = crossSlope from X = 0 to baseLength. The probe runs from
			// (distance1, crossSlope1) toward (distance2, crossSlope2). Null is returned when
			// baseLength is near zero, when the two distances are near equal, or when the two
			// slopes are near equal.
			if ( ComparisonHelpers.DistancesNearEqual ( 0.0, baseLength ) || 
				 ComparisonHelpers.DistancesNearEqual ( distance1, distance2 ) || 
				 ComparisonHelpers.SlopesNearEqual ( crossSlope1, crossSlope2 ) )
				return null;
			
			// Example: baseLength 100, crossSlope -2, and a probe from (10, 2) to (30, -6). The
			// slope falls 0.4 per unit of distance and reaches -2 at distance 20, so the hit lies
			// at (20, -2), inside the 0..100 segment.
			Line	vectorSlopeLine = new Line ( new DPoint3d ( 0.0, crossSlope ), new DPoint3d ( baseLength, crossSlope ) );
			DPoint3d crossSlopeStart = new DPoint3d ( distance1, crossSlope1 );
			DPoint3d crossSlopeEnd = new DPoint3d ( distance2, crossSlope2 );
			DVector3d crossSlopeVector = new DVector3d ( crossSlopeStart, crossSlopeEnd );
						
			LinearIntersection lInt = null;

			if ( vectorSlopeLine != null )
			{
				// The probe is first cast forward from its start point. If that finds nothing, the
				// direction is negated and cast again, so the target may lie on either side of
				// (distance1, crossSlope1). The hit nearest the start point is returned, or null
				// when both casts miss.
				LinearIntersectionCollection lInts = vectorSlopeLine.Intersect ( crossSlopeStart, crossSlopeVector );

				if ( lInts.Count > 0 )
				{
					lInt = lInts.GetNearest ( crossSlopeStart );
				}
				else
				{
					crossSlopeVector.NegateInPlace();
					lInts = vectorSlopeLine.Intersect ( crossSlopeStart, crossSlopeVector );
					
					if ( lInts.Count > 0 )
						lInt = lInts.GetNearest ( crossSlopeStart );
				}
			}

			return lInt;
		}
		
		//***************************************************************************                               
		public static LinearIntersection FindVectorSlopeDistanceIntersection ( double distance, 
			double distance1, double crossSlope1, 
			double distance2, double crossSlope2 )
		{
			// Same method as FindVectorSlopeCrossSlopeIntersection, but the target is the vertical
			// line X = distance. Null is returned when the two distances or the two slopes are
			// near equal; there is no base-length check.
			if ( ComparisonHelpers.DistancesNearEqual ( distance1, distance2 ) || 
				 ComparisonHelpers.SlopesNearEqual ( crossSlope1, crossSlope2 ) )
				return null;
				
			// The target segment only spans Y from -50 to 50, so a crossing outside that slope
			// band is not found. Example: distance 25 with the probe (10, 2) to (30, -6) gives Y =
			// 2 - 0.4 * 15 = -4.
			Line	vectorDistanceLine = new Line ( new DPoint3d ( distance, -50.0 ), new DPoint3d ( distance, 50.0 ) );
			DPoint3d crossSlopeStart = new DPoint3d ( distance1, crossSlope1 );
			DPoint3d crossSlopeEnd = new DPoint3d ( distance2, crossSlope2 );
			DVector3d crossSlopeVector = new DVector3d ( crossSlopeStart, crossSlopeEnd );
						
			LinearIntersection lInt = null;

			if ( vectorDistanceLine != null )
			{
				LinearIntersectionCollection lInts = vectorDistanceLine.Intersect ( crossSlopeStart, crossSlopeVector );

				if ( lInts.Count > 0 )
				{
					lInt = lInts.GetNearest ( crossSlopeStart );
				}
				else
				{
					crossSlopeVector.NegateInPlace();
					lInts = vectorDistanceLine.Intersect ( crossSlopeStart, crossSlopeVector );
					
					if ( lInts.Count > 0 )
						lInt = lInts.GetNearest ( crossSlopeStart );
				}				
			}

			return lInt;
		}
		
		//***************************************************************************                               
		// Given the top-level, "parent" horizontal element, build up local lists of
		// Spirals and CircularArcs
		public class CurveInfo
		{
			/// <summary>
			/// m_element is the whole horizontal that every station is measured along. m_elements
			/// holds the consecutive arcs and spirals of one set in path order, filled by
			/// GetCurveSets. m_range is an optional override of the set's range and stays empty
			/// until a StartDistance or StopDistance setter, or SetApplicationRange, runs. m_arcs
			/// is a cache built on first read.
			/// </summary>
			private	LinearElement				m_element;
			private List<LinearElement>			m_elements;
			private DistanceRange?				m_range;
			private List<ArcInfo>				m_arcs;				
			/// <summary>
			/// GetCurveSets sets these flags and distances when a BSpline leaf comes before or
			/// after this set in the flattened element list.
			/// </summary>
			private bool						m_startsWithBspline;
			private bool						m_endsWithBspline;
			private double						m_startBsplineDistance;
			private double						m_endBsplineDistance;
						
			//***************************************************************************                               
			public CurveInfo ( LinearElement element )
			{
				// Elements starts empty; GetCurveSets fills it through the Elements property.
				m_element       = element;
				m_elements      = new List<LinearElement>();
			}
			
			//***************************************************************************                               
			public LinearElement Element
			{
				get { return m_element; }
			}
			
			//***************************************************************************                               
			public List<LinearElement> Elements
			{
				get { return m_elements; }
			}
			
			//***************************************************************************                               
			public List<ArcInfo> Arcs
			{
				get 
				{ 
					// Built once on first read and then cached. Elements must therefore be
					// complete before Arcs, Radius or LeftOrRight is first read, because later
					// additions are not picked up. Only CircularArc members produce entries;
					// spirals are skipped.
					if ( m_arcs == null )
					{
						m_arcs = new List<ArcInfo>();

						if ( m_elements.Count > 0 )
						{
							foreach ( LinearElement linearElement in m_elements )
							{
								if ( linearElement is CircularArc )
								{
									ArcInfo arcInfo = new ArcInfo();
									CircularArc arc = linearElement as CircularArc;
                            
									// Gives a signed radius: a positive sweep angle yields a
									// negative radius, and any other sweep yields a positive one.
									// Example: radius 500 with sweep +0.3 becomes -500.
									arcInfo.m_radius = arc.Radius * (arc.SweepAngle > 0.0 ? -1.0 : 1.0);
									
									// The arc's start and end are projected perpendicularly onto
									// the whole horizontal to get their distances along it. When a
									// projection returns null, this code leaves the matching
									// ArcInfo field unset.
									LinearPoint point = m_element.ProjectPointOnPerpendicular ( linearElement.StartPoint.Coordinates );
									if ( point != null )
										arcInfo.m_dStartStn = point.DistanceAlong;
										
									point = m_element.ProjectPointOnPerpendicular ( linearElement.EndPoint.Coordinates );
									if ( point != null )
										arcInfo.m_dStopStn  = point.DistanceAlong;
										
									m_arcs.Add ( arcInfo );
								}
							}
						}
					}
					
					return m_arcs; 
				}
			}
			
			//***************************************************************************                               
			public IEnumerable<double> Radius
			{
				get
				{  
					// Yields each arc's signed radius in Arcs order; enumerating it triggers the
					// Arcs cache build.
					foreach ( ArcInfo arcInfo in this.Arcs )
						yield return arcInfo.m_radius;
				} 
			}
			
			//***************************************************************************                               
			public int LeftOrRight
			{
				get 
				{
					// Uses only the sign of the first arc's radius. The result is -1 when the
					// first arc has a positive sweep, +1 otherwise, and 0 when the set has no
					// circular arc at all, for example a set of spirals only.
					int norr = 0;
					foreach ( double radius in this.Radius )
					{
						norr = radius < 0.0 ? -1 : +1;
						break;
					}
					
					return norr;
				}
			}
			
			//***************************************************************************                               
			public double StartCurveDistance
			{
				get
				{ 
					// Distance of the first element's start point projected onto the whole
					// horizontal. Returns 0.0 when the set is empty or the projection fails, so
					// those cases look like a real distance of zero.
					if ( m_elements.Count == 0 )
						return 0.0;
					
					LinearPoint pt = m_element.ProjectPointOnPerpendicular ( m_elements[0].StartPoint.Coordinates );
					if ( pt != null )
						return pt.DistanceAlong;
					
					return 0.0;
				}
			}
			
			//***************************************************************************                               
			public double StopCurveDistance
			{
				get
				{ 
					// Same as StartCurveDistance, using the last element's end point.
					if ( m_elements.Count == 0 )
						return 0.0;
					
					LinearPoint pt = m_element.ProjectPointOnPerpendicular ( m_elements[m_elements.Count-1].EndPoint.Coordinates );
					if ( pt != null )
						return pt.DistanceAlong;
					
					return 0.0;
				}
			}
			
			//***************************************************************************                               
			public double StartDistance
			{
				get
				{ 
					// Without an override, the geometric StartCurveDistance is returned. Once any
					// setter or SetApplicationRange has run, both ends come from m_range.
					if ( m_range.HasValue )
						return m_range.Value.StartDistance;
					else
						return StartCurveDistance;
				}
				set 
				{ 
					// Setting one end when no range exists captures the other end from the current
					// geometry. Example: setting StartDistance to 90 on a set spanning 100..250
					// stores the range 90..250, and the stop no longer follows the geometry.
					if ( m_range.HasValue )
						m_range = new DistanceRange ( value, m_range.Value.StopDistance );
					else
						m_range = new DistanceRange ( value, StopCurveDistance ); 
				}
			}

			//***************************************************************************                               
			public double StopDistance
			{
				get 
				{ 
					if ( m_range.HasValue )
						return m_range.Value.StopDistance;
					else
						return StopCurveDistance;
				}
				set 
				{ 
					// Mirror of the StartDistance setter: the start is captured from
					// StartCurveDistance when no range exists yet.
					if ( m_range.HasValue )
						m_range = new DistanceRange ( m_range.Value.StartDistance, value );
					else
						m_range = new DistanceRange ( StartCurveDistance, value ); 
				}
			}
			
			//***************************************************************************                               
			public double StartSpiralLength
			{
				get
				{
					// Requires at least one element; on an empty set this indexer throws
					// ArgumentOutOfRangeException. Returns the first element's length only when it
					// is a Spiral, otherwise 0.0.
					if ( m_elements[0] is Spiral )
						return m_elements[0].Length;
						
					return 0.0;
				}
				
			}
			
			//***************************************************************************                               
			public double StopSpiralLength
			{
				get
				{
					// Same as StartSpiralLength for the last element, with the same non-empty
					// requirement.
					if ( m_elements[m_elements.Count-1] is Spiral )
						return m_elements[m_elements.Count-1].Length;
						
					return 0.0;
				}
				
			}

			//***************************************************************************                               
			public bool StartsWithBspline
			{
				get { return m_startsWithBspline; }
				set { m_startsWithBspline = value; }
			}	
			
			//***************************************************************************                               
			public bool EndsWithBspline
			{
				get { return m_endsWithBspline; }
				set { m_endsWithBspline = value; }
			}
			
			//***************************************************************************                               
			public double StartBsplineDistance
			{
				get { return m_startBsplineDistance; }
				set { m_startBsplineDistance = value; }
			}
			
			//***************************************************************************                               
			public double EndBsplineDistance
			{
				get { return m_endBsplineDistance; }
				set { m_endBsplineDistance = value; }
			}
			
			//***************************************************************************                               
			public void SetApplicationRange ( double startDistance, double stopDistance )
			{
				// Sets both ends at once, with no check that start is below stop.
				m_range = new DistanceRange ( startDistance, stopDistance );
			}
			
		};
		
		//***************************************************************************                               
		public static List<CurveInfo> GetCurveSets ( LinearElement element )
		{
			List<CurveInfo> curveSet = new List<CurveInfo>();
			
			if ( element != null )
			{
				List<LinearElement> leafElements = new List<LinearElement>();
				
				// Works on the flattened leaves in path order, so sets never span nested complexes
				// differently from the flat sequence.
				GetLinearElements ( element, ref leafElements );
				// These locals carry state between iterations. createNewSet makes the next curve
				// leaf open a new CurveInfo. bFoundBspline and StartBsplineDistance remember a
				// B-spline seen since the last set was opened, so the next set can be marked as
				// starting after it.
				bool createNewSet				    = true;
				bool bFoundBspline				    = false;
				double StartBsplineDistance 		= 0.0;
				
				for ( int i=0; i<leafElements.Count; i++ )
				{
					// Every BSpline leaf outputs the localized "BSplinesInAlignment" text and
					// breaks the current set. The set before it is marked only once as ending at
					// the B-spline's projected start; if that projection fails, the set's
					// StopCurveDistance is used instead.
					if ( leafElements[i] is BSpline )
					{
						createNewSet = true;
						string message = string.Format ( StringLocalizer.Instance.GetLocalizedString ( "BSplinesInAlignment" ) );
						ShowErrorMessage ( message, message, false );
						
						LinearPoint pt			= null;
						if ( curveSet.Count > 0 && curveSet[curveSet.Count-1].EndsWithBspline == false )
						{
							curveSet[curveSet.Count-1].EndsWithBspline = true;
							pt = element.ProjectPointOnPerpendicular ( leafElements[i].StartPoint.Coordinates );
							curveSet[curveSet.Count-1].EndBsplineDistance = pt != null ? (pt.DistanceAlong) : (curveSet[curveSet.Count-1].StopCurveDistance);
						}
						
						bFoundBspline = true;
				
						// The B-spline's projected end distance is kept for the next set. If the
						// end cannot be projected, the pending flag is cleared, so the next set is
						// not marked.
						pt						= element.ProjectPointOnPerpendicular ( leafElements[i].EndPoint.Coordinates );
						if ( pt != null )
						{
							StartBsplineDistance 		= (pt.DistanceAlong);
						}
						else
						{
							bFoundBspline = false;
						}
					}
					else if ( leafElements[i] is Line )
					{
						// A Line only closes the current set. It does not clear a pending
						// B-spline, so the sequence B-spline, tangent, curve still marks that
						// curve's set as StartsWithBspline.
						createNewSet = true;
					}
					else
					{
						// Every other leaf type joins the current set, opening a new set first
						// when needed. This includes arcs, spirals and any type not tested above.
						if ( curveSet.Count == 0 || createNewSet )
						{
							curveSet.Add ( new CurveInfo(element) );
							
							if ( bFoundBspline )
							{
								curveSet[curveSet.Count-1].StartsWithBspline 		= true;
								curveSet[curveSet.Count-1].StartBsplineDistance	= StartBsplineDistance;
							}
							
							bFoundBspline = false;
							createNewSet = false;
						}
					
						curveSet[curveSet.Count-1].Elements.Add ( leafElements[i] );

						// The set is closed whenever IsSameCurveSet rejects the next leaf.
						// Example: Line, Spiral+, Arc+, Spiral+, Line, Arc- gives two sets,
						// {Spiral, Arc, Spiral} and {Arc}. An Arc+ followed directly by an Arc-
						// also splits.
						if ( i+1 < leafElements.Count && 
						     !IsSameCurveSet ( leafElements[i],  leafElements[i+1] ) )
							createNewSet = true;
					}
				}
			}
				
			return curveSet;		
		}

		
		//***************************************************************************                               
		public static void GetLanesInfo ( SuperElevationSectionNamedEntityRule rule, ref List<LaneInfo> leftLanesInfo, ref List<LaneInfo> rightLanesInfo )
		{
			// Works on a sorted copy of the name set's super elevations and keeps only Primary
			// ones. Each one's base horizontal is cut to its start..end distances and offset to
			// its outside and inside edges; a null cut skips that super elevation.
			List<SuperElevationNamedEntity> supers = new List<SuperElevationNamedEntity>(rule.SuperElevationNameSet.SuperElevations);
			supers.Sort ( new SuperElevationNamedEntitySet.SuperelevationSorter() );
			foreach ( SuperElevationNamedEntity super in supers )
			{
				if ( super.Type == SuperElevationType.Primary )
				{
					LinearElement	baseEdge			= super.BaseHorizontal.PlanGeometry.GetPartialByDistances ( super.StartDistance, super.EndDistance );
					
					if ( baseEdge != null )
					{
						LinearElement	outsideEdge			= baseEdge.GetOffsetElement ( super.OutsideEdgeOffset );
						LinearElement	insideEdge			= baseEdge.GetOffsetElement ( super.InsideEdgeOffset );

						if ( super.SideOfCenterline == Side.Left )
						{
							// Drops entries whose width is not positive or whose normal cross
							// slope is NaN. double.Equals(double.NaN) is true for a NaN value,
							// unlike the == operator, so this test does catch NaN. Every side
							// other than Left goes to the right list and is tagged Side.Right.
							if ( super.Width > 0.0 && super.NormalCrossSlope.Equals ( double.NaN ) == false )
								leftLanesInfo.Add ( new LaneInfo ( outsideEdge, super.OutsideEdgeOffset, super.Width, insideEdge, super.InsideEdgeOffset, super.NormalCrossSlope, Side.Left, super.Name ) );
						}
						else
						{
							if ( super.Width > 0.0 && super.NormalCrossSlope.Equals ( double.NaN ) == false )
								rightLanesInfo.Add ( new LaneInfo ( outsideEdge, super.OutsideEdgeOffset, super.Width, insideEdge, super.InsideEdgeOffset, super.NormalCrossSlope, Side.Right, super.Name ) );
						}
					}
				}
			}
			
			// The lists are appended to, not cleared. In the final order the left list is
			// descending by outside offset and the right list is ascending.
			leftLanesInfo.Sort ( new LaneInfo.LeftSorter() );
			rightLanesInfo.Sort ( new LaneInfo.RightSorter() );
		}
		
		//***************************************************************************                               
		public static void GetMinMax ( List<DPoint3d> points, ref DPoint3d low, ref DPoint3d high )
		{
			// Only widens the box it is given, so the caller must seed it. Either seed low and
			// high with the first point, or seed low with double.MaxValue and high with
			// double.MinValue. An empty list leaves both unchanged. Each axis is handled
			// separately, so the result corners need not be actual points.
			foreach ( DPoint3d point in points )
			{
				if ( low.X > point.X )
					low.X = point.X;
					
				if ( low.Y > point.Y )
					low.Y = point.Y;
					
				if ( low.Z > point.Z )
					low.Z = point.Z;
					
				if ( high.X < point.X )
					high.X = point.X;
					
				if ( high.Y < point.Y )
					high.Y = point.Y;
					
				if ( high.Z < point.Z )
					high.Z = point.Z;
			}
		}
		
		//***************************************************************************
		private static void AddTransitionNeedsAdjusting ( SuperElevationNamedEntity	super, double distance, double slope, bool isLeftPivot, 
				bool reversePivot, OptionEntry<SuperElevationTransitionType> transitionType, OptionEntry<RDSuperPointType> pointType, double nonLinearCurveLength )
		{
			// The initial LeftEdge is always overwritten. Without reversePivot the pivot is
			// LeftEdge when isLeftPivot is true and RightEdge otherwise. reversePivot swaps both
			// outcomes and also negates the slope, so a slope of 0.02 becomes -0.02 on the
			// opposite edge.
			OptionEntry<PivotEdgeType> pivotMethod	= new OptionEntry<PivotEdgeType>(PivotEdgeType.LeftEdge);

			if ( reversePivot == false )
				pivotMethod.Value = isLeftPivot ? PivotEdgeType.LeftEdge : PivotEdgeType.RightEdge;
			else
				pivotMethod.Value = isLeftPivot ? PivotEdgeType.RightEdge : PivotEdgeType.LeftEdge;
				
            // Distances within tolerance of the super elevation's ends are snapped onto those
            // ends, so the inclusive range test below accepts values that differ only by rounding.
            // Any other distance outside StartDistance..EndDistance is quietly not added.
            if ( ComparisonHelpers.DistancesNearEqual ( distance, super.StartDistance ) )
                distance = super.StartDistance;

            if ( ComparisonHelpers.DistancesNearEqual ( distance, super.EndDistance ) )
                distance = super.EndDistance;

			double revSlope = slope;
			if ( reversePivot )
				revSlope = -revSlope;

			if ( distance >= super.StartDistance && distance <= super.EndDistance )
				super.AddSuperTransitionNeedsAdjusting ( new DistanceAlongEntry ( distance, DistanceAlongEntry.FormatTypes.Station ), 
														 new SlopeEntry ( revSlope ), pivotMethod, transitionType, pointType, nonLinearCurveLength, true );
		}
		
		//***************************************************************************                               
		public static SortedDictionary<string,double> GetSuperPointsFromTemplate ( IObjectSpace objectSpace, CorridorRule corridorRule, double startStation, double stopStation )
		{
			// The result maps each template point name to its X offset, with keys in the default
			// string-comparer order.
			SortedDictionary<string,double> retVal = new SortedDictionary<string,double>();
			
			if ( corridorRule != null )
			{
				TemplateHelpers.SetDelimitor();
				
				foreach ( CorridorDrop drop in corridorRule.TemplateDrops )
				{
					TemplateDrop templateDrop = drop as TemplateDrop;
					
					// A drop is used only when it has a template and overlaps the station range.
					// Drops that start at or after stopStation, or stop at or before startStation,
					// are skipped, so a drop that only touches an end is excluded.
					if ( templateDrop == null || 
						 templateDrop.Template == null || 
						 templateDrop.StartStation >= stopStation || 
						 templateDrop.StopStation  <= startStation )
						continue;
						
					System.Collections.ICollection templateNames = TemplateHelpers.GetTemplatePointNames ( templateDrop.Template.Value, true );
										
					foreach ( string templatePoint in templateNames )
					{
						double x = 0.0;
						double y = 0.0;

						// When several drops define the same point name, the X farther from zero
						// wins. Example: -3.6 in one template and -4.2 in another keeps -4.2. A
						// point whose coordinates cannot be read keeps its earlier value, or is
						// left out if it had none.
						if ( retVal.ContainsKey ( templatePoint ) )
						{
							if ( TemplateHelpers.GetPointCoordinates ( templateDrop.Template.Value, templatePoint, ref x, ref y ) && 
								 Math.Abs ( x ) > Math.Abs ( retVal[templatePoint] ) )
								retVal[templatePoint] = x;
						}
						else
						{
							if ( TemplateHelpers.GetPointCoordinates ( templateDrop.Template.Value, templatePoint, ref x, ref y ) )
								retVal.Add ( templatePoint, x );
						}
					}
				}
			}
			
			return retVal;
		}		
		
		//******************************************************************************
		public static void GetPossibleCircularConstraints ( ConstraintType type, SuperElevationTransitionEntity transition, ref List<string> list )
		{
			// Walks depth-first. For each rule that references this transition and is constrained
			// in the requested way (distance or slope), the target transition's name is added and
			// that target's own rules are followed. The list also serves as the visited set, so a
			// cycle stops when a name repeats, and names already in the list are not explored. A
			// null transition or list does nothing.
			if ( transition != null && list != null )
			{
				IList<SuperElevationTransitionEntityRule> nameRules = new List<SuperElevationTransitionEntityRule>(transition.GetRuleReferences<SuperElevationTransitionEntityRule>());
			
				foreach ( SuperElevationTransitionEntityRule rule in nameRules )
				{
				    if ( ( type == ConstraintType.Distance && rule.IsDistanceConstrained == true ) ||
				         ( type == ConstraintType.Slope && rule.IsSlopeConstrained == true ) )
				    {
						if ( rule.TargetSuperElevationTransition != null )
						{
							string transitionName = rule.TargetSuperElevationTransition.Name;
							
							if ( !string.IsNullOrEmpty ( transitionName ) && !list.Contains ( transitionName ) )
							{
								list.Add ( transitionName ); 
								
								// recursively find other targets.
								GetPossibleCircularConstraints ( type, rule.TargetSuperElevationTransition, ref list );
							}
						}
				    }
				}
			}
		}		
	    
		//******************************************************************************
		public static void GetPossibleSuperelevationCircularConstraints ( SuperElevationNamedEntity super, ref List<string> list )
		{
			// Same walk over super elevations. It follows only slope-constrained rules whose
			// reference super elevation is this object, and collects the names of the parent super
			// elevations of their target transitions.
			if ( super != null && list != null )
			{
				IList<SuperElevationTransitionEntityRule> nameRules = new List<SuperElevationTransitionEntityRule>(super.GetRuleReferences<SuperElevationTransitionEntityRule>());
			
				foreach ( SuperElevationTransitionEntityRule rule in nameRules )
				{
				    if ( rule.IsSlopeConstrained == true && rule.ReferenceSlopeConstraintSuperElevationEntity != null && super == rule.ReferenceSlopeConstraintSuperElevationEntity )
				    {
						if ( rule.TargetSuperElevationTransition != null && rule.TargetSuperElevationTransition.ParentSuperElevation != null )
						{
							string superName = rule.TargetSuperElevationTransition.ParentSuperElevation.Name;
							
							if ( !string.IsNullOrEmpty ( superName ) && !list.Contains ( superName ) )
							{
								list.Add ( superName ); 
								
								// recursively find other targets.
								GetPossibleSuperelevationCircularConstraints ( rule.TargetSuperElevationTransition.ParentSuperElevation, ref list );
							}
						}
				    }
				}
			}
		}		

        //******************************************************************************		
		public static string GetStationFormatted ( LinearEntity2dInPlan baseline, double chainage )
		{
			// The baseline must not be null. The text comes from the formatting provider
			// registered under the fixed identifier string, using the baseline's stationing, or
			// null when the baseline has no stationing entity.
			IFormattingProvider formattingProvider = FormattingProvidersManager.Instance["{8DF6E6DF-7CFF-4c3a-B34C-EB36DA62B4A1}"];
			Stationing stationing = ( baseline.StationingEntity != null ) ? baseline.StationingEntity.Stationing : null;
		
			return formattingProvider.FormatValue ( chainage, stationing );
		}
		
		//******************************************************************************
		public static double GetStationUnformatted ( LinearEntity2dInPlan baseline, string station )
		{
			// Inverse of GetStationFormatted, using the same provider and stationing. The parsed
			// object is cast directly to double.
			IFormattingProvider formattingProvider = FormattingProvidersManager.Instance["{8DF6E6DF-7CFF-4c3a-B34C-EB36DA62B4A1}"];
			Stationing stationing = (baseline.StationingEntity != null) ? baseline.StationingEntity.Stationing : null;
		
			return ( double ) formattingProvider.Parse ( station, stationing );
		}		

	    //******************************************************************************
	    public static double GetScaleFactor(int rounding)
	    {
			// Ratio of UORs per meter to UORs per master unit, rounded to the given number of
			// decimals with Math.Round's default to-even midpoint rule. Example: 10000 per meter
			// and 3048 per master unit gives 3.28083989..., which rounding 4 turns into 3.2808.
			IFileInfo fileInfo = ServiceManager.Instance.GetService<IFileInfo>();
			double factor = Math.Round(fileInfo.ActiveModelUORsPerMeter / fileInfo.ActiveModelUORsPerMasterUnit, rounding);

			return factor;
	    }
	    
	    //******************************************************************************
		public static bool AddSuperConstraints ( IObjectTracker objectSpace, SuperElevationSectionNamedEntity section, 
			List<LaneInfo> leftLanesInfo, List<LaneInfo> rightLanesInfo )
		{
			bool retVal = false;
		
			// Holders for one lane's transitions, filled while walking SuperTransitions. The
			// run-in holders are cleared after each FullSuperIn and the run-out holders at each
			// NormalCrownOut, so each group pairs with the full-super transition that closes it.
			SuperElevationTransitionEntity	nc_in			= null;
			SuperElevationTransitionEntity	sr_in			= null;
			SuperElevationTransitionEntity	rc_in			= null;
			SuperElevationTransitionEntity	fs_in			= null;
			SuperElevationTransitionEntity	fs_out			= null;
			SuperElevationTransitionEntity	rc_out			= null;
			SuperElevationTransitionEntity	sr_out			= null;
			SuperElevationTransitionEntity	nc_out			= null;
			
			// prevRadius is the radius found just past the latest FullSuperIn, and curRadius the
			// radius found just before the latest FullSuperOut. Each is set back to 0 when its
			// group is consumed.
			double							prevRadius		= 0.0;
			double							curRadius		= 0.0;
			
			OptionEntry<SuperElevationDistanceConstraintType> offsetConstraint = new OptionEntry<SuperElevationDistanceConstraintType> ( SuperElevationDistanceConstraintType.DistanceOffset );
			OptionEntry<SuperElevationDistanceConstraintType> vectorConstraint = new OptionEntry<SuperElevationDistanceConstraintType> ( SuperElevationDistanceConstraintType.VectorSlope );
			OptionEntry<SuperElevationSlopeConstraintType> crossConstraint = new OptionEntry<SuperElevationSlopeConstraintType> ( SuperElevationSlopeConstraintType.CrossSlope );
			OptionEntry<SuperElevationSlopeConstraintType> mirrorConstraint= new OptionEntry<SuperElevationSlopeConstraintType> ( SuperElevationSlopeConstraintType.MirrorCrossSlope );		
			
			LaneInfo laneInfo;
			bool doingLeftFirst = false;
			bool done           = false;
			// Runs at most two passes. The first takes the left list when it is non-empty, the
			// second the right list. When the left list is empty, the first pass already takes the
			// right side and ends the loop, and an empty right list ends it without a right pass.
			// Only the entry at index 0 of each side is processed.
			while ( !done )
			{
				if ( doingLeftFirst == false && leftLanesInfo.Count > 0 )
				{
					// The ascending sort puts the most negative left offset at index 0, for
					// example -7.2 ahead of -3.6. It reorders the caller's list in place.
					leftLanesInfo.Sort ( new LaneInfo.RightSorter() );
					laneInfo			= leftLanesInfo[0];
				}
				else
                {
					if ( rightLanesInfo.Count == 0 )
						break;
						
					// The descending sort puts the largest right offset at index 0, for example
					// 7.2 ahead of 3.6; done stops the loop after this pass.
					rightLanesInfo.Sort ( new LaneInfo.LeftSorter() );
					laneInfo			= rightLanesInfo[0];
					
					done		   = true;					
				}

				// Find the lane that shares this edge.
				SuperElevationNamedEntity super		= section.GetSuperElevationByEdgeOffsets ( laneInfo.InsideEdgeOffset, laneInfo.OutsideEdgeOffset );
				
				if ( super != null )
				{
					// Reset for each lane so that transitions left pending from the left pass
					// cannot pair with those of the right pass.
					nc_in			= null;
					sr_in			= null;
					rc_in			= null;
					fs_in			= null;
					fs_out			= null;
					rc_out			= null;
					sr_out			= null;
					nc_out			= null;

					prevRadius		= 0.0;
					curRadius		= 0.0;
					// The pairing below depends on the order in which SuperTransitions yields the
					// transitions. In every side test below, a Left lane matches a negative radius
					// and a Right lane matches a positive one.
					foreach ( SuperElevationTransitionEntity transition in super.SuperTransitions )
					{
                        RDSuperPointType pointType = transition.PointType.Value;
						switch ( pointType )
						{
							case RDSuperPointType.NormalCrownIn:
								nc_in = transition;
								break;

							case RDSuperPointType.SuperRunoffIn:			
								sr_in = transition;
								break;
							
							case RDSuperPointType.ReverseCrownIn:
								rc_in = transition;
								break;
								
							case RDSuperPointType.FullSuperIn:
								fs_in = transition;
								// Samples the base horizontal at offset 0, stepping forward from
								// the FullSuperIn distance by 0.001 for up to 30 units (30000
								// samples). It takes the first point with non-zero, finite
								// curvature and sets prevRadius = 1 / curvature, so the radius
								// keeps the curvature's sign. A point off the geometry stops the
								// search and leaves prevRadius unchanged.
								double factor = fs_in.Distance;
								for ( double step = 0.0; step < 30.0; step += 0.001 )
								{
									LinearPoint linearPoint = super.BaseHorizontal.PlanGeometry.GetPointAtDistanceOffset ( factor + step, 0.0 );
									if ( linearPoint == null )
										break;
										
									if ( linearPoint.Curvature != 0.0 && !double.IsInfinity ( linearPoint.Curvature ) )
									{
										prevRadius = 1.0 / linearPoint.Curvature;
										break;
									}
								}
								
								// A FullSuperOut still pending means the previous curve's run-out
								// has not reached its NormalCrownOut. In that case the other lanes
								// are tied to the pending out group when the side test passes
								// against curRadius, otherwise to the in group when it passes
								// against prevRadius. That break leaves the switch, so the in
								// group is not cleared on that path.
								if ( fs_out != null )
								{
									// Apply rules for actual inside/out of lane.
									if ( ( super.SideOfCenterline==Side.Left && curRadius<0.0 ) || ( super.SideOfCenterline==Side.Right && curRadius>0.0 ) )
									{
										AddConstraintsToOtherLanes ( super, nc_out, null, rc_out, fs_out );
										break;
									}							
									else if ( ( super.SideOfCenterline==Side.Left && prevRadius<0.0 ) || ( super.SideOfCenterline==Side.Right && prevRadius>0.0 ) )
									{
										AddConstraintsToOtherLanes ( super, nc_in, null, rc_in, fs_in );
										break;
									}							
								}
								else
								{
									// Apply rules for actual inside/out of lane.
									if ( ( super.SideOfCenterline==Side.Left && prevRadius<0.0 ) || ( super.SideOfCenterline==Side.Right && prevRadius>0.0 ) )
									{
										// When the side test passes against prevRadius, the run-in
										// transitions are tied together. First the code checks
										// whether NC→RC and RC→FS change slope at different rates:
										// 100*(rc-nc)/(nc.d-rc.d) against 100*(fs-rc)/(rc.d-fs.d),
										// with a difference over 0.001 counting. Example: nc -0.02
										// at 100, rc 0 at 130 and fs 0.06 at 190 give -0.0667
										// against -0.1, so the rates differ. A zero RC→FS change
										// never counts as different.
										bool segmentsHaveDiffreentTransitionTypes = false;
										if ( nc_in != null && rc_in != null && fs_in != null )
										{
											double slope1 = rc_in.CrossSlope - nc_in.CrossSlope;
											double slope2 = fs_in.CrossSlope - rc_in.CrossSlope;
											
											if ( slope2 != 0.0 && Math.Abs ( (100.0*slope1)/(nc_in.Distance-rc_in.Distance) - (100.0*slope2)/(rc_in.Distance-fs_in.Distance) ) > 0.001 )
												segmentsHaveDiffreentTransitionTypes = true;
										}
										
										if ( nc_in != null && sr_in == null && fs_in != null )
										{
											// Each distance offset passed is the current signed
											// spacing; NC at 100 and FS at 190 give -90. Without
											// SR, NC is tied to FS, and RC is tied to NC only when
											// the rates differ. With SR, NC is tied to SR and SR
											// to FS.
											nc_in.SetDistanceConstraint ( offsetConstraint, fs_in, null,  new DoubleEntry ( nc_in.Distance-fs_in.Distance ) );
										}
										
										if ( nc_in != null && sr_in == null && rc_in != null && segmentsHaveDiffreentTransitionTypes == true )
										{
											rc_in.SetDistanceConstraint ( offsetConstraint, nc_in, null,  new DoubleEntry ( rc_in.Distance-nc_in.Distance ) );
										}
										
										if ( sr_in != null && nc_in != null && fs_in != null )
										{
											nc_in.SetDistanceConstraint ( offsetConstraint, sr_in, null,  new DoubleEntry ( nc_in.Distance-sr_in.Distance ) );
											sr_in.SetDistanceConstraint ( offsetConstraint, fs_in, null,  new DoubleEntry ( sr_in.Distance-fs_in.Distance ) );
										}

										// RC gets a vector-slope distance constraint between its
										// neighbours: SR and FS when SR exists, otherwise NC and
										// FS, but only when the rates match. Its slope is tied to
										// NC as a cross slope when both have the same Math.Sign,
										// and as a mirror otherwise. Example: rc 0 has sign 0 and
										// nc -0.02 has sign -1, so RC gets a mirror constraint.
										if ( nc_in != null && fs_in != null )
										{
											if ( rc_in != null )
											{
												if ( sr_in != null )
												{
													rc_in.SetDistanceConstraint ( vectorConstraint, sr_in, fs_in, null );

													if ( Math.Sign ( rc_in.CrossSlope ) == Math.Sign ( nc_in.CrossSlope ) )
														rc_in.SetSlopeConstraint ( crossConstraint, null, nc_in, null );
													else
														rc_in.SetSlopeConstraint ( mirrorConstraint, null, nc_in, null );
												}
												else
												{													
													if ( segmentsHaveDiffreentTransitionTypes == false ) 
														rc_in.SetDistanceConstraint ( vectorConstraint, nc_in, fs_in, null );															

													if ( Math.Sign ( rc_in.CrossSlope ) == Math.Sign ( nc_in.CrossSlope ) )
														rc_in.SetSlopeConstraint ( crossConstraint, null, nc_in, null );
													else
														rc_in.SetSlopeConstraint ( mirrorConstraint, null, nc_in, null );
												}
											}

											// Ties the other lanes of the section to this run-in
											// group.
											AddConstraintsToOtherLanes ( super, nc_in, sr_in, rc_in, fs_in );
										}
									}
								}

								// The run-in group is consumed here. fs_in stays set so a later
								// FullSuperOut can tie its slope to it.
								nc_in = null;
								sr_in = null;
								rc_in = null;
								break;

                            case RDSuperPointType.FullSuperOut:
								fs_out = transition;
								// Same sampling as for FullSuperIn, but stepping backward from the
								// FullSuperOut distance, and it sets curRadius.
								double factor2 = fs_out.Distance;
								for ( double step = 0.0; step < 30.0; step += 0.001 )
								{
									LinearPoint linearPoint = super.BaseHorizontal.PlanGeometry.GetPointAtDistanceOffset ( factor2 - step, 0.0 );
									if ( linearPoint == null )
										break;
										
									if ( linearPoint.Curvature != 0.0 && !double.IsInfinity ( linearPoint.Curvature ) )
									{
										curRadius = 1.0 / linearPoint.Curvature;
										break;
									}
								}
								
								// Apply rules for actual inside/out of lane.
								if ( ( super.SideOfCenterline==Side.Left && curRadius<0.0 ) || ( super.SideOfCenterline==Side.Right && curRadius>0.0 ) )
								{
									// Only when the side test passes both for the curve ending
									// here (curRadius) and for the one begun at fs_in (prevRadius)
									// is the FullSuperOut slope tied to the FullSuperIn slope.
									if ( fs_in != null )
									{
										// Apply rules for actual inside/out of lane.
										if ( ( super.SideOfCenterline==Side.Left && prevRadius<0.0 ) || ( super.SideOfCenterline==Side.Right && prevRadius>0.0 ) )
										{
											fs_out.SetSlopeConstraint ( crossConstraint, null, fs_in, null );
										}							
									}
								}

								// fs_in and prevRadius are consumed at every FullSuperOut, whether
								// or not a constraint was set.
								fs_in = null;
								prevRadius = 0.0;
								break;
								
							
                            case RDSuperPointType.ReverseCrownOut:
								rc_out = transition;
								break;
								
							case RDSuperPointType.SuperRunoffOut:			
								sr_out = transition;
								break;

							case RDSuperPointType.NormalCrownOut:			
								nc_out = transition;

								// A NormalCrownOut closes a run-out group only when a FullSuperOut
								// is pending and the side test passes against curRadius. The rules
								// mirror the run-in case, using the out transitions.
								if ( fs_out != null )
								{
									// Apply rules for actual inside/out of lane.
									if ( ( super.SideOfCenterline==Side.Left && curRadius<0.0 ) || ( super.SideOfCenterline==Side.Right && curRadius>0.0 ) )
									{
										bool segmentsHaveDiffreentTransitionTypes = false;
										if ( nc_out != null && rc_out != null && fs_out != null )
										{
											double slope1 = rc_out.CrossSlope - nc_out.CrossSlope;
											double slope2 = fs_out.CrossSlope - rc_out.CrossSlope;
											
											// Same rate comparison as on the run-in, applied to
											// NC→RC and RC→FS of the run-out.
											if ( slope2 != 0.0 && Math.Abs ( (100.0*slope1)/(nc_out.Distance-rc_out.Distance) - (100.0*slope2)/(rc_out.Distance-fs_out.Distance) ) > 0.001 )
												segmentsHaveDiffreentTransitionTypes = true;
										}

										if ( nc_out != null && sr_out == null && fs_out != null )
										{
											nc_out.SetDistanceConstraint ( offsetConstraint, fs_out, null,  new DoubleEntry ( nc_out.Distance-fs_out.Distance ) );
										}
										
										if ( nc_out != null && sr_out == null && rc_out != null && segmentsHaveDiffreentTransitionTypes == true )
										{
											rc_out.SetDistanceConstraint ( offsetConstraint, nc_out, null,  new DoubleEntry ( rc_out.Distance-nc_out.Distance ) );
										}
										
										if ( sr_out != null && nc_out != null && fs_out != null )
										{
											sr_out.SetDistanceConstraint ( offsetConstraint, fs_out, null,  new DoubleEntry ( sr_out.Distance-fs_out.Distance ) );
											nc_out.SetDistanceConstraint ( offsetConstraint, sr_out, null,  new DoubleEntry ( nc_out.Distance-sr_out.Distance ) );
										}

										if ( nc_out != null && fs_out != null )
										{
											if ( rc_out != null )
											{
												if ( sr_out != null )
												{
													rc_out.SetDistanceConstraint ( vectorConstraint, sr_out, fs_out, null );

													if ( Math.Sign ( rc_out.CrossSlope ) == Math.Sign ( nc_out.CrossSlope ) )
														rc_out.SetSlopeConstraint ( crossConstraint, null, nc_out, null );
													else
														rc_out.SetSlopeConstraint ( mirrorConstraint, null, nc_out, null );
												}
												else
												{													
													if ( segmentsHaveDiffreentTransitionTypes == false ) 
														rc_out.SetDistanceConstraint ( vectorConstraint, nc_out, fs_out, null );															

													if ( Math.Sign ( rc_out.CrossSlope ) == Math.Sign ( nc_out.CrossSlope ) )
														rc_out.SetSlopeConstraint ( crossConstraint, null, nc_out, null );
													else
														rc_out.SetSlopeConstraint ( mirrorConstraint, null, nc_out, null );
												}
											}						   

											// There are no constraints on low side.  THe high side has
											// the constraints.  The low side are all set at 0 deflection.
												
											AddConstraintsToOtherLanes ( super, nc_out, sr_out, rc_out, fs_out );
										}
									}
								}

								// The run-out group is reset whether or not constraints were set,
								// so a NormalCrownOut with no pending FullSuperOut simply discards
								// the group.
								nc_out = null;
								rc_out = null;
								sr_out = null;
								fs_out = null;
								curRadius = 0.0;
								break;
							default:
								break;
						}
					}
				}
				
				doingLeftFirst = true;
			}
			
			return retVal;
		}

        //******************************************************************************                               
		public enum HighLowSide { LOW,HIGH };
		
		//******************************************************************************                               
		public static bool AddConstraintsToOtherLanes ( SuperElevationNamedEntity super, SuperElevationTransitionEntity transitionNC,
			SuperElevationTransitionEntity	transitionSR, SuperElevationTransitionEntity transitionRC,
			SuperElevationTransitionEntity	transitionFS )
		{
			bool retVal = false;
		
			// Ties every other super elevation in the same section's name set to the given group.
			// Those on the same side as super are treated as HIGH and the rest as LOW; for a
			// non-Left super, every non-Left other counts as the same side. The result is the
			// value of the last ConstrainHighLowSide call.
			foreach ( SuperElevationNamedEntity otherSuper in super.ParentSuperElevationSection.SuperElevationNameSet )
			{
				if ( otherSuper != super )
				{
					if ( super.SideOfCenterline==Side.Left )
					{
						if ( otherSuper.SideOfCenterline==Side.Left )
							retVal = ConstrainHighLowSide ( otherSuper, transitionNC, transitionSR, transitionRC, transitionFS, HighLowSide.HIGH );
						else
							retVal = ConstrainHighLowSide ( otherSuper, transitionNC, transitionSR, transitionRC, transitionFS, HighLowSide.LOW );
					}
					else
					{
						if ( otherSuper.SideOfCenterline==Side.Left )
							retVal = ConstrainHighLowSide ( otherSuper, transitionNC, transitionSR, transitionRC, transitionFS, HighLowSide.LOW );
						else
							retVal = ConstrainHighLowSide ( otherSuper, transitionNC, transitionSR, transitionRC, transitionFS, HighLowSide.HIGH );
					}
				}
			}
			
			return retVal;
		}

		//***************************************************************************                               
		public static string GetStationForPointName ( LinearEntity2dInPlan horizontal, DistanceAlongEntry distanceEntry )
		{
			// The distance is rounded to a whole unit with Math.Round's to-even rule (12.5 gives
			// 12, 13.5 gives 14) before formatting. Any text from the first '.' onward is then cut
			// off. A null entry gives string.Empty, and a null horizontal or stationing formats
			// without stationing.
			string stationString	= string.Empty;
			
			if ( distanceEntry != null )
			{
				stationString = FormattingProvidersManager.Instance["{8DF6E6DF-7CFF-4c3a-B34C-EB36DA62B4A1}"].FormatValue ( Math.Round ( distanceEntry.Value ), horizontal != null && horizontal.StationingEntity != null ? horizontal.StationingEntity.Stationing : null );
				
				if ( stationString.Contains ( "." ) )
					return stationString.Substring ( 0, stationString.IndexOf ( "." ) );
			}
				
			return stationString;
		}		
		
        //******************************************************************************                               
		public static bool ConstrainHighLowSide ( SuperElevationNamedEntity		super, 
								SuperElevationTransitionEntity	transitionNC,
								SuperElevationTransitionEntity	transitionSR,
								SuperElevationTransitionEntity  transitionRC,
								SuperElevationTransitionEntity	transitionFS,
								HighLowSide						side
							)
		{	
			bool retVal					= false;
			
			// Each counterpart on super is looked up by the name "<super.Name> - <label>", where
			// the label comes from GetStationForPointName applied to the given transition's
			// distance. Only transitions named in that pattern at the same whole-unit station are
			// found. A null given transition leaves its counterpart null, and a null counterpart
			// is skipped below.
			string name					= "";
			SuperElevationTransitionEntity	lowNc			= null;
			SuperElevationTransitionEntity	lowSr			= null;
			SuperElevationTransitionEntity	lowRc			= null;
			SuperElevationTransitionEntity	lowFs			= null;

			OptionEntry<SuperElevationDistanceConstraintType> offsetConstraint = new OptionEntry<SuperElevationDistanceConstraintType> ( SuperElevationDistanceConstraintType.DistanceOffset );
			OptionEntry<SuperElevationSlopeConstraintType> crossConstraint = new OptionEntry<SuperElevationSlopeConstraintType> ( SuperElevationSlopeConstraintType.CrossSlope );
			OptionEntry<SuperElevationSlopeConstraintType> mirrorConstraint= new OptionEntry<SuperElevationSlopeConstraintType> ( SuperElevationSlopeConstraintType.MirrorCrossSlope );		
			OptionEntry<SuperElevationSlopeConstraintType> vectorslopeConstraint = new OptionEntry<SuperElevationSlopeConstraintType> ( SuperElevationSlopeConstraintType.VectorSlope );		
	
			if ( transitionNC != null )
			{
				name= super.Name;
				name		+= " - " + GetStationForPointName ( super.BaseHorizontal, transitionNC.DistanceEntry );
				super.GetTransitionByName ( name, ref lowNc );
			}
						
			if ( transitionSR != null )
			{
				name= super.Name;
				name		+= " - " + GetStationForPointName ( super.BaseHorizontal, transitionSR.DistanceEntry );
				super.GetTransitionByName ( name, ref lowSr );
			}

			if ( transitionRC != null )
			{
				name= super.Name;
				name		+= " - " + GetStationForPointName ( super.BaseHorizontal, transitionRC.DistanceEntry );
				super.GetTransitionByName ( name, ref lowRc );
			}
						
			if ( transitionFS != null )
			{
				name= super.Name;
				name		+= " - " + GetStationForPointName ( super.BaseHorizontal, transitionFS.DistanceEntry );
				super.GetTransitionByName ( name, ref lowFs );
			}

			// Start the deflections off at 0.
			if ( side == HighLowSide.HIGH  )
			{
				// On the HIGH side, each found counterpart gets a zero distance offset from its
				// given transition. It also gets a cross-slope constraint when the slopes are near
				// equal, or a mirror constraint when only their magnitudes are near equal (for
				// example 0.02 against -0.02); otherwise its slope is left unconstrained.
				if ( lowNc != null && transitionNC != null )
				{
					lowNc.SetDistanceConstraint ( offsetConstraint, transitionNC, null,  new DoubleEntry ( 0.0 ) );

					if ( ComparisonHelpers.SlopesNearEqual ( lowNc.CrossSlopeEntry.Value, transitionNC.CrossSlopeEntry.Value ) )
					{
						lowNc.SetSlopeConstraint ( crossConstraint, null, transitionNC, null );
					}
					else if ( ComparisonHelpers.SlopesNearEqual ( Math.Abs(lowNc.CrossSlopeEntry.Value), Math.Abs(transitionNC.CrossSlopeEntry.Value) ) )
					{
						lowNc.SetSlopeConstraint ( mirrorConstraint, null, transitionNC, null );
					}
				}
							
				// The SR counterpart on the HIGH side gets only the cross-slope case, not the
				// mirror case.
				if ( lowSr != null && transitionRC != null )
				{
					lowSr.SetDistanceConstraint ( offsetConstraint, transitionSR, null,  new DoubleEntry ( 0.0 ) );
					
					if ( ComparisonHelpers.SlopesNearEqual ( lowSr.CrossSlopeEntry.Value, transitionSR.CrossSlopeEntry.Value ) )
					{
						lowSr.SetSlopeConstraint ( crossConstraint, null, transitionSR, null );
					}
				}
				
				if ( lowRc != null && transitionRC != null )
				{
					lowRc.SetDistanceConstraint ( offsetConstraint, transitionRC, null,  new DoubleEntry ( 0.0 ) );
					
					if ( ComparisonHelpers.SlopesNearEqual ( lowRc.CrossSlopeEntry.Value, transitionRC.CrossSlopeEntry.Value ) )
					{
						lowRc.SetSlopeConstraint ( crossConstraint, null, transitionRC, null );
					}
					else if ( ComparisonHelpers.SlopesNearEqual ( Math.Abs(lowRc.CrossSlopeEntry.Value), Math.Abs(transitionRC.CrossSlopeEntry.Value) ) )
					{
						lowRc.SetSlopeConstraint ( mirrorConstraint, null, transitionRC, null );
					}
				}
				
								
				if ( lowFs != null && transitionFS != null )
				{
					lowFs.SetDistanceConstraint ( offsetConstraint, transitionFS, null,  new DoubleEntry ( 0.0 ) );
					
					if ( ComparisonHelpers.SlopesNearEqual ( lowFs.CrossSlopeEntry.Value, transitionFS.CrossSlopeEntry.Value ) )
					{
						lowFs.SetSlopeConstraint ( crossConstraint, null, transitionFS, null );
						return retVal;
					}
					else if ( ComparisonHelpers.SlopesNearEqual ( Math.Abs(lowFs.CrossSlopeEntry.Value), Math.Abs(transitionFS.CrossSlopeEntry.Value) ) )
					{
						lowFs.SetSlopeConstraint ( mirrorConstraint, null, transitionFS, null );
						return retVal;
					}
				}
			}
			else
			{
				// The LOW side treats NC, RC and FS the same way as the HIGH side; only SR
				// differs.
				if ( lowNc != null && transitionNC != null )
				{
					lowNc.SetDistanceConstraint ( offsetConstraint, transitionNC, null,  new DoubleEntry ( 0.0 ) );
					
					if ( ComparisonHelpers.SlopesNearEqual ( lowNc.CrossSlopeEntry.Value, transitionNC.CrossSlopeEntry.Value ) )
					{
						lowNc.SetSlopeConstraint ( crossConstraint, null, transitionNC, null );
					}
					else if ( ComparisonHelpers.SlopesNearEqual ( Math.Abs(lowNc.CrossSlopeEntry.Value), Math.Abs(transitionNC.CrossSlopeEntry.Value) ) )
					{
						lowNc.SetSlopeConstraint ( mirrorConstraint, null, transitionNC, null );
					}
				}
				
				if ( lowSr != null && transitionSR != null )
				{
					lowSr.SetDistanceConstraint ( offsetConstraint, transitionSR, null,  new DoubleEntry ( 0.0 ) );
					
					// On the LOW side, the SR counterpart's slope becomes a vector slope between
					// the NC and RC counterparts instead of following the given SR slope. This
					// needs both of those counterparts to have been found.
					if ( lowNc != null && lowRc != null )
					{
						lowSr.SetSlopeConstraint ( vectorslopeConstraint, null, lowNc, lowRc );
					}
				}
							
				if ( lowRc != null && transitionRC != null )
				{
					lowRc.SetDistanceConstraint ( offsetConstraint, transitionRC, null,  new DoubleEntry ( 0.0 ) );
					
					if ( ComparisonHelpers.SlopesNearEqual ( lowRc.CrossSlopeEntry.Value, transitionRC.CrossSlopeEntry.Value ) )
					{
						lowRc.SetSlopeConstraint ( crossConstraint, null, transitionRC, null );
					}
					else if ( ComparisonHelpers.SlopesNearEqual ( Math.Abs(lowRc.CrossSlopeEntry.Value), Math.Abs(transitionRC.CrossSlopeEntry.Value) ) )
					{
						lowRc.SetSlopeConstraint ( mirrorConstraint, null, transitionRC, null );
					}
				}
				
								
				if ( lowFs != null && transitionFS != null )
				{
					lowFs.SetDistanceConstraint ( offsetConstraint, transitionFS, null,  new DoubleEntry ( 0.0 ) );
					
					if ( ComparisonHelpers.SlopesNearEqual ( lowFs.CrossSlopeEntry.Value, transitionFS.CrossSlopeEntry.Value ) )
					{
						lowFs.SetSlopeConstraint ( crossConstraint, null, transitionFS, null );
						return retVal;
					}
					else if ( ComparisonHelpers.SlopesNearEqual ( Math.Abs(lowFs.CrossSlopeEntry.Value), Math.Abs(transitionFS.CrossSlopeEntry.Value) ) )
					{
						lowFs.SetSlopeConstraint ( mirrorConstraint, null, transitionFS, null );
					}
				}
			}

			return retVal;		
		}
		
		//***************************************************************************
		public static bool RunEngine ( IObjectTracker objectSpace, SuperElevationSectionNamedEntityRule rule )
		{
			bool retVal = false;
			
			// An empty rule file returns true and does nothing else. A rule with no usable lanes
			// outputs the localized "NoSuperElevationObjects" text and returns true. Otherwise
			// only rule files ending in .xml (case-insensitive) are computed, and the method
			// returns false.
			if ( string.IsNullOrEmpty ( rule.RuleFile ) )
				return true;
				
			List<LaneInfo> leftLanesInfo	= new List<LaneInfo>();
			List<LaneInfo> rightLanesInfo	= new List<LaneInfo>();
			
			GetLanesInfo ( rule, ref leftLanesInfo, ref rightLanesInfo );
			
			// With exactly one lane across both sides, PivotMethod "5" is replaced by "0" on the
			// rule object itself before the lanes are grouped.
			if ( leftLanesInfo.Count + rightLanesInfo.Count == 1 && rule.PivotMethod == "5" )
				rule.PivotMethod = "0";
				
			if ( leftLanesInfo.Count == 0 && rightLanesInfo.Count == 0 )
			{
				string message = string.Format ( StringLocalizer.Instance.GetLocalizedString ( "NoSuperElevationObjects" ), rule.TargetSuperElevationSection.Name );
				ShowErrorMessage ( message, message, false );
				return true;
			}
			
			if ( rule.RuleFile.EndsWith ( ".xml", true, null ) )
			{
				// BeginCompute(true) is paired with the EndCompute at the end of this block, which
				// runs even when the rule file does not exist.
				rule.TargetSuperElevationSection.BeginCompute ( true );
				
				// Old transitions are removed only when the rule file exists, inside the
				// Begin/EndCompute pair.
				if ( File.Exists ( rule.RuleFile ) )
					rule.RemoveTransitions();
				
				if ( File.Exists ( rule.RuleFile ) )
				{
					List<CurveInfo> curveSets = GetCurveSets ( rule.BaseHorizontal.PlanGeometry );
					
					if ( curveSets != null )
					{
						// Drops curve sets lying wholly outside the rule's range; a set touching
						// the range at one distance is kept. Iterating from the end means RemoveAt
						// never shifts sets not yet visited.
						for ( int i=curveSets.Count-1; i>=0; i-- )
						{
							CurveInfo curveInfo = curveSets[i];
							
							if ( curveInfo.StartDistance > rule.EndDistance || curveInfo.StopDistance < rule.StartDistance )
								curveSets.RemoveAt ( i );
						}
						
						SuperelevationCalculator calculator		= new SuperelevationCalculator ( rule );
						ComputeSuperInput computeSuperInput		= new ComputeSuperInput ( calculator );
						computeSuperInput.CurveSets				= curveSets;
						
						SuperRangeLaneSet laneSet				= null;
						double lastOffset						= 0.0;
						
						// Groups lanes into sets of adjacent lanes for the calculator. Left lanes
						// are taken from the last index backward; the list is descending by
						// outside offset, so the most negative lane comes first. A lane joins the
						// current set when its outside edge is near equal to the previous lane's
						// inside edge; otherwise it starts a new set.
						for ( int i=leftLanesInfo.Count-1; i>=0; i-- )
						{
							if ( i == leftLanesInfo.Count-1 )
							{
								laneSet = new SuperRangeLaneSet ( calculator.TransitionOptions.HalfLaneWidth );
								laneSet.AddLane ( leftLanesInfo[i], rule.PivotMethod );
								lastOffset = leftLanesInfo[i].InsideEdgeOffset;
								computeSuperInput.LaneSets.Add ( laneSet );
							}
							else if ( ComparisonHelpers.DistancesNearEqual ( leftLanesInfo[i].OutsideEdgeOffset, lastOffset ) )
							{
								laneSet.AddLane ( leftLanesInfo[i], rule.PivotMethod );
								lastOffset = leftLanesInfo[i].InsideEdgeOffset;
							}
							else
							{
								laneSet = new SuperRangeLaneSet ( calculator.TransitionOptions.HalfLaneWidth );
								laneSet.AddLane ( leftLanesInfo[i], rule.PivotMethod );
								lastOffset = leftLanesInfo[i].InsideEdgeOffset;
								computeSuperInput.LaneSets.Add ( laneSet );
							}
						}
						
						// Right lanes continue from the innermost one, and the first right lane
						// may join the last left set. Example: left lanes -7.2..-3.6 and -3.6..0
						// with a right lane 0..3.6 form one set. The -7.2 lane opens it with
						// lastOffset -3.6, the next lane matches -3.6 and moves lastOffset to 0,
						// and the right lane's inside edge 0 matches. A gap, such as a right lane
						// starting at 1.0, opens a new set.
						for ( int i=0; i<rightLanesInfo.Count; i++ )
						{
							if ( laneSet == null )
							{
								laneSet = new SuperRangeLaneSet ( calculator.TransitionOptions.HalfLaneWidth );
								laneSet.AddLane ( rightLanesInfo[i], rule.PivotMethod );
								lastOffset = rightLanesInfo[i].OutsideEdgeOffset;
								computeSuperInput.LaneSets.Add ( laneSet );
							}
							else if ( ComparisonHelpers.DistancesNearEqual ( rightLanesInfo[i].InsideEdgeOffset, lastOffset ) )
							{
								laneSet.AddLane ( rightLanesInfo[i], rule.PivotMethod );
								lastOffset = rightLanesInfo[i].OutsideEdgeOffset;
							}
							else
							{
								laneSet = new SuperRangeLaneSet ( calculator.TransitionOptions.HalfLaneWidth );
								laneSet.AddLane ( rightLanesInfo[i], rule.PivotMethod );
								lastOffset = rightLanesInfo[i].OutsideEdgeOffset;
								computeSuperInput.LaneSets.Add ( laneSet );
							}
						}
						
						// After Compute, the rule of every Primary super elevation in the name set
						// is persisted through the object tracker.
						calculator.Compute ( computeSuperInput );
						
						foreach ( SuperElevationNamedEntity super in rule.SuperElevationNameSet )
						{
							if ( super.Type == SuperElevationType.Primary )
								objectSpace.PersistChanges ( super.Rule );
						}
					}
				}
				
				rule.TargetSuperElevationSection.EndCompute();
			}
			
			return retVal;
		}
		
		//***************************************************************************
		public static string PersistRuntimeVariableSelections ( RuntimeVariables runtimeVariables )
		{
			// Serializes every runtime variable into one RuntimeVariables element with a
			// RuntimeVariable child for each. Each child carries name, a type (boolean, decimal or
			// integer, with anything else written as string), value, description when non-empty,
			// an override name ("none" when unmatched), minimum and maximum when non-empty, and
			// one SelectionValue child per selection. Children follow the dictionary's enumeration
			// order. The returned text has no XML declaration.
			XmlDocument xmlDocument		= new XmlDocument();
			XmlNode rootNode			= xmlDocument.CreateElement ( "RuntimeVariables" );
			
			foreach ( KeyValuePair<string, RuntimeVariable> pair in runtimeVariables.RuntimeVariableList )
			{
				XmlNode variableNode			= xmlDocument.CreateElement ( "RuntimeVariable" );
				
				XmlAttribute nameAttribute		= xmlDocument.CreateAttribute ( "name" );
				nameAttribute.Value				= pair.Value.Name;
				variableNode.Attributes.Append ( nameAttribute );
				
				XmlAttribute typeAttribute		= xmlDocument.CreateAttribute ( "type" );
				switch ( pair.Value.Type )
				{
					case VariableType.BooleanVariable:
						typeAttribute.Value = "boolean";
						break;
						
					case VariableType.DoubleVariable:
						typeAttribute.Value = "decimal";
						break;
						
					case VariableType.IntegerVariable:
						typeAttribute.Value = "integer";
						break;
						
					default:
						typeAttribute.Value = "string";
						break;
				}
				variableNode.Attributes.Append ( typeAttribute );
				
				XmlAttribute valueAttribute		= xmlDocument.CreateAttribute ( "value" );
				valueAttribute.Value			= pair.Value.Value;
				variableNode.Attributes.Append ( valueAttribute );
				
				if ( pair.Value.Description != "" )
				{
					XmlAttribute descriptionAttribute	= xmlDocument.CreateAttribute ( "description" );
					descriptionAttribute.Value			= pair.Value.Description;
					variableNode.Attributes.Append ( descriptionAttribute );
				}
				
				XmlAttribute overrideAttribute	= xmlDocument.CreateAttribute ( "overRideInternalOptionVariable" );
				switch ( pair.Value.OverrideVariable )
				{
					case OverrideInternalOptionVariableType.InterpolateTables:
						overrideAttribute.Value = "interpolateTables";
						break;
						
					case OverrideInternalOptionVariableType.PercentTransitionOnTangent:
						overrideAttribute.Value = "percentTransitionOnTangent";
						break;
						
					case OverrideInternalOptionVariableType.UseSpiralLength:
						overrideAttribute.Value = "useSpiralLength";
						break;
						
					case OverrideInternalOptionVariableType.LengthsAreTotalTransition:
						overrideAttribute.Value = "lengthsAreTotalTransition";
						break;
						
					case OverrideInternalOptionVariableType.TransitionType:
						overrideAttribute.Value = "transitionType";
						break;
						
					case OverrideInternalOptionVariableType.NonLinearCurveLength:
						overrideAttribute.Value = "nonLinearCurveLength";
						break;
						
					case OverrideInternalOptionVariableType.StartInsideLaneRotationWithOutside:
						overrideAttribute.Value = "startInsideLaneRotationWithOutside";
						break;
						
					case OverrideInternalOptionVariableType.RunoutIsFixedLength:
						overrideAttribute.Value = "runoutIsFixedLength";
						break;
						
					case OverrideInternalOptionVariableType.RunoutLength:
						overrideAttribute.Value = "runoutLength";
						break;
						
					case OverrideInternalOptionVariableType.RotatedLanes:
						overrideAttribute.Value = "rotatedLanes";
						break;
						
					default:
						overrideAttribute.Value = "none";
						break;
				}
				variableNode.Attributes.Append ( overrideAttribute );
				
				if ( pair.Value.MinimumValue != "" )
				{
					XmlAttribute minimumAttribute	= xmlDocument.CreateAttribute ( "minimumValue" );
					minimumAttribute.Value			= pair.Value.MinimumValue;
					variableNode.Attributes.Append ( minimumAttribute );
				}
				
				if ( pair.Value.MaximumValue != "" )
				{
					XmlAttribute maximumAttribute	= xmlDocument.CreateAttribute ( "maximumValue" );
					maximumAttribute.Value			= pair.Value.MaximumValue;
					variableNode.Attributes.Append ( maximumAttribute );
				}
				
				if ( pair.Value.SelectionValues != null && pair.Value.SelectionValues.Count > 0 )
				{
					foreach ( string selectionValue in pair.Value.SelectionValues )
					{
						XmlNode selectionNode				= xmlDocument.CreateElement ( "SelectionValue" );
						XmlAttribute selectionAttribute		= xmlDocument.CreateAttribute ( "value" );
						selectionAttribute.Value			= selectionValue;
						selectionNode.Attributes.Append ( selectionAttribute );
						variableNode.AppendChild ( selectionNode );
					}
				}
				
				rootNode.AppendChild ( variableNode );
			}
			
			xmlDocument.AppendChild ( rootNode );
			
			return xmlDocument.OuterXml;
		}
		
		//***********************************************************************
		public class SuperImportLane
		{
			/// <summary>
			/// One parsed row of an import file from ReadSuperElevationImportLanes. The station is
			/// kept as the raw text from the file, and nothing can change after construction.
			/// </summary>
			private string					m_name;
			private string					m_strFormattedStation;
			private double					m_crossSlope;
			private PivotEdgeType 			m_pivotEdgeType;
			private SuperElevationTransitionType	m_transitionType;
			private RDSuperPointType		m_pointType;
			private double					m_nonLinearCurveLength;
			
			//*********************************************************************** 
			public SuperImportLane ( string name, string strFormattedStation, double crossSlope, PivotEdgeType pivotEdgeType, SuperElevationTransitionType transitionType, RDSuperPointType pointType, double nonLinearCurveLength )
			{
				m_name					= name;
				m_strFormattedStation	= strFormattedStation;
				m_crossSlope			= crossSlope;
				m_pivotEdgeType			= pivotEdgeType;
				m_transitionType		= transitionType;
				m_pointType				= pointType;
				m_nonLinearCurveLength	= nonLinearCurveLength;
			}
			
			//***************************************************************************                               
			public string Name
			{
				get { return m_name; }
			}
			
			//***************************************************************************                               
			public string StrFormattedStation
			{
				get { return m_strFormattedStation; }
			}
			
			//***************************************************************************                               
			public double CrossSlope
			{
				get { return m_crossSlope; }
			}

			//***************************************************************************                               
			public PivotEdgeType PivotEdgeType
			{
				get { return m_pivotEdgeType; }
			}
			
			//***************************************************************************                               
			public SuperElevationTransitionType TransitionType
			{
				get { return m_transitionType; }
			}
			
			//***************************************************************************                               
			public RDSuperPointType PointType
			{
				get { return m_pointType; }
			}
			
			//***************************************************************************                               
			public double NonLinearCurveLength
			{
				get { return m_nonLinearCurveLength; }
			}
		};
		
		//***************************************************************************                               
		public static List<SuperImportLane> ReadSuperElevationImportLanes ( string filename )
		{
			List<SuperImportLane> lanes = new List<SuperImportLane>();

			// A null or empty name, or a missing file, gives an empty list. FileShare.ReadWrite
			// allows the file to be read while another process has it open for writing.
			if ( !string.IsNullOrEmpty ( filename ) && File.Exists ( filename ) )
			{
				using ( FileStream stream = new FileStream ( filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite ) )
				{
					using ( StreamReader reader = new StreamReader ( stream ) )
					{
						char [] delimiters	= CultureInfo.CurrentCulture.TextInfo.ListSeparator.ToCharArray();
							
						while ( reader.Peek() >= 0 )
						{
							string line	= reader.ReadLine().Trim();
							
							if ( string.IsNullOrEmpty ( line ) )
								continue;
								
							string[] parts	= line.Split ( delimiters );

							// A row needs at least four fields: name, station text, cross slope
							// and pivot. Blank lines and shorter rows are skipped.
							if ( parts.Length <= 3 )
								continue;
								
							try
							{							
								for ( int i=0; i<parts.Length; i++ )
								{
									parts[i] = parts[i].Trim();
								}
								
								string laneName			= parts[0];
								string strFotmattedStation	= parts[1];								
								double crossSlope		= Convert.ToDouble ( parts[2] );
								double	nonLinearCurveLength= 0.0;
								
								PivotEdgeType pivotEdgeType;
								// Pivot codes LS and RS, in any case, map to LeftEdge and
								// RightEdge. Any other code skips the whole row, because this
								// continue applies to the enclosing while loop.
								switch ( parts[3].ToUpper() )
								{
									case "LS":
										pivotEdgeType		= PivotEdgeType.LeftEdge;
										break;
										
									case "RS":
										pivotEdgeType		= PivotEdgeType.RightEdge;
										break;
										
									default:
										continue;
								}
								
								// The optional fifth field is the point type; unknown or empty
								// codes leave UndefinedType. Example: the row
								// "L1,100.00,-2.5,rs,ncin" under en-US gives RightEdge,
								// NormalCrownIn, Linear and a curve length of 0.
								RDSuperPointType pointType		= RDSuperPointType.UndefinedType;
								if ( parts.Length > 4 && parts[4] != null && !string.IsNullOrEmpty ( parts[4] ) )
								{
									switch ( parts[4].ToUpper() )
									{
										case "FS":
											pointType		= RDSuperPointType.FullSuper;
											break;
											
										case "FSIN":
											pointType		= RDSuperPointType.FullSuperIn;
											break;
											
										case "FSOUT":
											pointType		= RDSuperPointType.FullSuperOut;
											break;
											
										case "LC":
											pointType		= RDSuperPointType.SuperRunoff;
											break;
											
										case "LCIN":
											pointType		= RDSuperPointType.SuperRunoffIn;
											break;
											
										case "LCOUT":
											pointType		= RDSuperPointType.SuperRunoffOut;
											break;
											
										case "NC":
											pointType		= RDSuperPointType.NormalCrown;
											break;

										case "NCIN":
											pointType		= RDSuperPointType.NormalCrownIn;
											break;
											
										case "NCOUT":
											pointType		= RDSuperPointType.NormalCrownOut;
											break;			
											
										case "RC":
											pointType		= RDSuperPointType.ReverseCrown;
											break;		
											
										case "RCIN":
											pointType		= RDSuperPointType.ReverseCrownIn;
											break;
											
										case "RCOUT":
											pointType		= RDSuperPointType.ReverseCrownOut;
											break;
											
										default:
											break;
									}
								}

								// The optional sixth field is the transition type; empty or
								// unknown codes leave Linear.
								SuperElevationTransitionType transitionType	= SuperElevationTransitionType.Linear;
								if ( parts.Length > 5 && parts[5] != null && !string.IsNullOrEmpty ( parts[5] ) )
								{
									switch ( parts[5].ToUpper() )
									{
										case "BRC":
											transitionType		= SuperElevationTransitionType.ReverseBiquadratic;
											break;
											
										case "CRC":
											transitionType		= SuperElevationTransitionType.ReverseCubic;
											break;
											
										case "PC":
											transitionType		= SuperElevationTransitionType.Parabolic;
											break;
											
										case "PRC":
											transitionType		= SuperElevationTransitionType.ReverseParabolic;
											break;
											
										case "SRC":
											transitionType		= SuperElevationTransitionType.ReverseParabolicSymmetrical;
											break;
																				
										default:
											break;
									}
								}
								
								// 7th column
								if ( parts.Length > 6 && parts[6] != null && !string.IsNullOrEmpty ( parts[6] ) )
								{
									// The seventh field is the non-linear curve length. Any row
									// that throws, such as one with a non-numeric cross slope or
									// length, is dropped by the empty catch without any message.
									nonLinearCurveLength = Convert.ToDouble ( parts[6] );
								}
								
								SuperImportLane lane = new SuperImportLane ( laneName, strFotmattedStation, crossSlope, pivotEdgeType, transitionType, pointType, nonLinearCurveLength );
							
								lanes.Add ( lane );
							}
							catch { }
						}
					}
				}
			}
			
			return lanes;
		}
		
		//***********************************************************************
		public class UnitConverter
		{
		  // field variables
		  private UnitType m_UserUnits;
		 
		  //********************************************************************
		  public UnitType UserUnits
		  {
			get { return m_UserUnits; }
			set { m_UserUnits = value; }
		  }

		  //********************************************************************
		  public UnitConverter ( UnitType UserUnits )
		  {
			m_UserUnits = UserUnits;
		  }

		  //********************************************************************
		  public double ConvertToMetric ( double numToConvert )
		  {
			double returnedValue;

			// Foot uses the international 0.3048 m, and US_SurveyFoot uses 1200/3937 m; every
			// other unit passes through unchanged. Example: 100 ft gives 30.48 m, and 100 survey
			// feet give about 30.48006 m.
			switch ( m_UserUnits )
			{
			  case UnitType.Foot:
				returnedValue = numToConvert * 0.30480;
				break;
			  case UnitType.US_SurveyFoot:
				returnedValue = numToConvert * 0.3048006096012192;
				break;
			  default:
				returnedValue = numToConvert;
				break;
			}

			return returnedValue;
		  }

		  //********************************************************************
		  public double ConvertFromMetric ( double numToConvert )
		  {
			double returnedValue;

			// Exact inverse of ConvertToMetric: 30.48 m becomes 100 ft, and other units pass
			// through unchanged.
			switch ( m_UserUnits )
			{
			  case UnitType.Foot:
				returnedValue = numToConvert / 0.30480;
				break;
			  case UnitType.US_SurveyFoot:
				returnedValue = numToConvert / 0.3048006096012192;
				break;
			  default:
				returnedValue = numToConvert;
				break;
			}

			return returnedValue;
		  }		  
		};
		
		//***************************************************************************                               
		public class CorridorAssociation
		{
			private string m_name 		= "";
			private string m_pivotPoint = "";
			private string m_superPoint = "";
			private string m_startStn	= "";
			private string m_stopStn	= "";
			private string m_priority	= "";
			
			//***************************************************************************
			public CorridorAssociation ( string name, string superPoint, string pivotPoint, string startStn, string stopStn, string priority )
			{
				// The argument order differs from the field order: the second argument is stored
				// as SuperPoint and the third as PivotPoint. BuildCorridorAssociation swaps which
				// name goes in which position from one row to the next. All values are kept as
				// text, and AssociateSuperToCorridor parses them.
				m_name		 = name;
				m_pivotPoint = pivotPoint;
				m_superPoint = superPoint;
				m_startStn	 = startStn;
				m_stopStn	 = stopStn;
				m_priority	 = priority;
			}
			
			//***************************************************************************
			public string Name
			{
				get { return m_name; }
			}
			
			//***************************************************************************
			public string PivotPoint
			{
				get { return m_pivotPoint; }
			}

			//***************************************************************************
			public string SuperPoint
			{
				get { return m_superPoint; }
			}
			
			//***************************************************************************
			public string StartStn
			{
				get { return m_startStn; }
			}

			//***************************************************************************
			public string StopStn
			{
				get { return m_stopStn; }
			}
			
			//***************************************************************************
			public string Priority
			{
				get { return m_priority; }
			}
		};
		
		//***************************************************************************                               
		//***************************************************************************
		private class SuperelevationControlLine
		{
			/// <summary>
			/// One control line per super elevation name. The offsets keep the largest-magnitude
			/// inside and outside edge offsets seen across sections. Stations maps distances along
			/// the corridor baseline geometry to the pivot side that begins there. NeedsAssociation
			/// is set once any super elevation of that name is found without point controls.
			/// </summary>
			private string m_name;
			private double m_insideOffset;
			private double m_outsideOffset;
			private SortedList<double, Side> m_stations;
			private bool m_needsAssociation;
			
			//***************************************************************************
			public SuperelevationControlLine ( string name )
			{
				m_name        = name;
				m_insideOffset  = 0.0;
				m_outsideOffset = 0.0;
				m_stations    = new SortedList<double, Side>();
				m_needsAssociation = false;
			}
			
			//***************************************************************************
			public string Name
			{
				get { return m_name; }
			}
			
			//***************************************************************************
			public double InsideOffset
			{
				get { return m_insideOffset; }
				set { m_insideOffset = value; }
			}
			
			//***************************************************************************
			public double OutsideOffset
			{
				get { return m_outsideOffset; }
				set { m_outsideOffset = value; }
			}
			
			//***************************************************************************
			public SortedList<double, Side> Stations
			{
				get { return m_stations; }
				set { m_stations = value; }
			}
			
			//***************************************************************************
			public bool NeedsAssociation
			{
				get { return m_needsAssociation; }
				set { m_needsAssociation = value; }
			}
			
			//*********************************************************************** 
			public class ControlLineSorter : IComparer<SuperelevationControlLine>
			{	
				public int Compare(SuperElevationHelpers.SuperelevationControlLine c1, SuperElevationHelpers.SuperelevationControlLine c2 )
				{            
					// Orders lines by outside offset. When two lines have near-equal offsets and
					// both have stations, the first station decides, so equal-offset lines sort
					// along the corridor.
					if ( ComparisonHelpers.DistancesNearEqual ( c1.OutsideOffset, c2.OutsideOffset ) && c1.Stations.Count > 0 && c2.Stations.Count > 0 )
						return c1.Stations.Keys[0].CompareTo ( c2.Stations.Keys[0] );
					else
						return c1.OutsideOffset.CompareTo ( c2.OutsideOffset );
				}
			}
		};
		
		//***************************************************************************
		public static bool ProjectEdges ( LinearElement baseRef, double baseStartDistance, double baseStopDistance,
			LinearElement line1, LinearElement line2 )
		{
			// Null outputs mean no distances are written back; only the bool is wanted.
			double? thisStart = null;
			double? thisStop  = null;
			
			return ProjectEdges ( baseRef, baseStartDistance, baseStopDistance, line1, line2, ref thisStart, ref thisStop );
		}

		//***************************************************************************
		public static bool ProjectEdges ( LinearElement baseRef, double baseStartDistance, double baseStopDistance,
			LinearElement line1, LinearElement line2, ref double? startDistance, ref double? stopDistance )
		{
			// Projection of a parent line to its own edges seems to be more reliable
			// than the other way around.
			if ( baseRef != null && line1 != null && line2 != null )
			{
				// Non-null starting values make ProjectLine write its distances back into these
				// variables.
				double? thisStart = 0.0;
				double? thisStop  = 0.0;			
			
				// Both lines are projected over the same base range and their projected ranges
				// compared. For the start, equal starts or either start lying strictly inside the
				// other range count as overlap, and the larger start is reported; the stop
				// likewise reports the smaller stop. The result is true only when both ends
				// overlap. Example: 100..200 and 150..250 give start 150, stop 200 and true, while
				// 100..140 and 150..250 give false.
				if ( ProjectLine ( baseRef, baseStartDistance, baseStopDistance, line1, ref thisStart, ref thisStop ) )
				{
					double? otherStart = 0.0;
					double? otherStop  = 0.0;
					if ( ProjectLine ( baseRef, baseStartDistance, baseStopDistance, line2, ref otherStart, ref otherStop ) )
					{
						// Set this line's start.
						bool thisStartOverlapsOther = false;
						if ( thisStart != null && otherStart != null )
						{
							if ( ComparisonHelpers.DistancesNearEqual(thisStart.Value, otherStart.Value ) )
							{
								// startDistance is written only when the caller passed a non-null
								// value; null means the value is not wanted. stopDistance below
								// follows the same rule.
								if ( startDistance != null )
									startDistance = thisStart;
									
								thisStartOverlapsOther = true;
							}
							else if ( thisStart > otherStart && thisStart < otherStop )
							{
								if ( startDistance != null )
									startDistance = thisStart;
									
								thisStartOverlapsOther = true;
							}
							else if ( otherStart > thisStart && otherStart < thisStop )
							{
								if ( startDistance != null )
									startDistance = otherStart;
									
								thisStartOverlapsOther = true;
							}
						}
						
						// Set this line's stop.
						bool thisStopOverlapsOther = false;
						if ( thisStop != null && otherStop != null )
						{
							if ( ComparisonHelpers.DistancesNearEqual(thisStop.Value, otherStop.Value ) )
							{
								if ( stopDistance != null )
									stopDistance = thisStop;
									
								thisStopOverlapsOther = true;
							}
							else if ( thisStop < otherStop && thisStop > otherStart )
							{
								if ( stopDistance != null )
									stopDistance = thisStop;
									
								thisStopOverlapsOther = true;
							}
							else if ( otherStop < thisStop && otherStop > thisStart )
							{
								if ( stopDistance != null )
									stopDistance = otherStop;
									
								thisStopOverlapsOther = true;
							}
						}

						if ( thisStartOverlapsOther && thisStopOverlapsOther )
							return true;
                    }
                }
			}

			return false;
		}
		
		//***************************************************************************
		public static bool ProjectLine ( LinearElement fromElement, double fromStart, double fromStop, LinearElement toElement )
		{
			double? toStart = null;
			double? toStop  = null;
			
			return ProjectLine ( fromElement, fromStart, fromStop, toElement, ref toStart, ref toStop );
		}
		
		//***************************************************************************
		public static bool ProjectLine ( LinearElement fromElement, double fromStart, double fromStop, LinearElement toElement, ref double? toStart, ref double? toStop )
		{
			// Projection of a parent line to its own edges seems to be more reliable
			// than the other way around.
			if ( fromElement != null && toElement != null )
			{
				// First obtain the points on the toElement that should project down to fromElement's
				// plain geometry, at distances fromStart and fromStop.
				LinearPoint ptOnParent  = ProjectPoint ( toElement, fromElement.GetPointAtDistanceOffset ( fromStart, 0.0 ) );
				// If the base point at fromStart does not hit toElement along its normal,
				// toElement's own start point is projected onto the base instead. The fromStop
				// point falls back to toElement's end point in the same way.
				if ( ptOnParent == null )
					ptOnParent = fromElement.ProjectPointOnPerpendicular ( toElement.StartPoint.Coordinates );
					
				LinearPoint ptOn2ndParent  = ProjectPoint ( toElement, fromElement.GetPointAtDistanceOffset ( fromStop, 0.0 ) );
				if ( ptOn2ndParent == null )
					ptOn2ndParent = fromElement.ProjectPointOnPerpendicular ( toElement.EndPoint.Coordinates );

				if ( ptOnParent != null && ptOn2ndParent != null )
				{
					// The point found on toElement is projected perpendicularly back onto
					// fromElement to get the matching base distance. Outputs are written only when
					// the caller passed non-null values.
					if ( toStart != null )
					{
						// Establish the distances along fromElement that would result in a perpendicular
						// projection to toElement at distance fromStart and fromStop.
						LinearPoint parentLinePt = fromElement.ProjectPointOnPerpendicular ( ptOnParent.Coordinates );
						if ( parentLinePt != null )
							toStart = parentLinePt.DistanceAlong;
					}
					
					if ( toStop != null )
					{
						LinearPoint parentLinePt = fromElement.ProjectPointOnPerpendicular ( ptOn2ndParent.Coordinates );
						if ( parentLinePt != null )
							toStop  = parentLinePt.DistanceAlong;
                    }
                    
                    if ( toStart != null && toStop != null )
	                {
	                    // Reversed results are swapped so start never exceeds stop, and values
	                    // within tolerance of the requested range are snapped to exactly fromStart
	                    // and fromStop. True is returned as soon as both points exist, even when
	                    // the caller asked for no distances.
	                    if ( toStart > toStop )
	                    {
	                        double savedVal = toStart.Value;
	                        toStart         = toStop;
	                        toStop          = savedVal;
	                    }
	                    
						if ( ComparisonHelpers.DistancesNearEqual ( fromStart, toStart.Value ) )
						{
							toStart = fromStart;
						}
						
						if ( ComparisonHelpers.DistancesNearEqual ( fromStop, toStop.Value ) )
						{
							toStop = fromStop;
						}
					}
					
					return true;
				}
			}
			
			return false;
		}
		
		//***************************************************************************
		public static LinearPoint ProjectPoint ( LinearElement element, LinearPoint point )
		{
			// A null offset means the caller does not want the offset back.
			double? unsignedOffset = null;
			
			return ProjectPoint ( element, point, ref unsignedOffset );
		}
		
		//***************************************************************************
		public static LinearPoint ProjectPoint ( LinearElement element, LinearPoint point, ref double? unSignedOffset )
		{
			if ( element != null && point != null )
			{
				LinearIntersection rightLInt	= null;
				LinearIntersection leftLInt		= null;

				// Casts from the point along its NormalVector and along the negated vector,
				// keeping from each direction the hit nearest the point.
				DVector3d vector				    = point.NormalVector;
				LinearIntersectionCollection lInts  = element.Intersect ( point.Coordinates, vector );
				
				if ( lInts.Count > 0 )
				{
					rightLInt = lInts.GetNearest ( point.Coordinates );
				}
				
				vector.NegateInPlace();
				lInts = element.Intersect ( point.Coordinates, vector );
				
				if ( lInts.Count > 0 )
				{
					leftLInt = lInts.GetNearest ( point.Coordinates );
				}
				
				if ( rightLInt != null && leftLInt != null )
				{
					// When both directions hit, the one with the smaller absolute
					// PointOn2.DistanceAlong wins; a tie goes to the normal direction. The point
					// returned is the hit's PointOn1, and the offset output is
					// PointOn2.DistanceAlong, written only when the caller passed a non-null
					// value. Null is returned when neither direction hits or an argument is null.
					if ( Math.Abs(rightLInt.PointOn2.DistanceAlong) <= Math.Abs(leftLInt.PointOn2.DistanceAlong) )
					{
						if ( unSignedOffset != null )
							unSignedOffset = rightLInt.PointOn2.DistanceAlong;
						
						return rightLInt.PointOn1;
					}
					else
					{
						if ( unSignedOffset != null )
							unSignedOffset = leftLInt.PointOn2.DistanceAlong;
							
						return leftLInt.PointOn1;
					}
				}
				else if ( rightLInt != null )
				{
					if ( unSignedOffset != null )
						unSignedOffset = rightLInt.PointOn2.DistanceAlong;
						
					return rightLInt.PointOn1;
				}
				else if ( leftLInt != null )
				{
					if ( unSignedOffset != null )
						unSignedOffset = leftLInt.PointOn2.DistanceAlong;
						
					return leftLInt.PointOn1;
				}
			}
			
			return null;
		}
		
		//***************************************************************************
		public static SuperElevationLaneEntity CreateSuperElevationLaneEntity ( LinearEntity2dInPlan planElement, SuperElevationNamedEntity superElevationNamedEntity, uint colorIndex )
		{
			SuperElevationLaneEntity laneEntity  = null;
			
			if ( planElement != null && planElement.SuperElevationSpace != null && 
			     planElement.SuperElevationSpace.SuperElevationLaneEntityNameSet != null )
			{
				// Lane entities are named "<section name>-<super name>". An existing entity with
				// that name is reused, with only its rule's colour index updated. A new entity is
				// added under the name GetNextAvailableName returns, which can differ from the
				// looked-up name. The result is null when the plan element lacks a super elevation
				// space or a lane name set.
				string name  = superElevationNamedEntity.ParentSuperElevationSection.Name + "-" + superElevationNamedEntity.Name;
				
				// First, try to find it before attempting to create it.
				laneEntity	= EntityLookupHelpers.GetSuperElevationLaneEntityFromName( name, planElement );
				
				if ( laneEntity == null )
				{
					laneEntity = new SuperElevationLaneEntity ( planElement, superElevationNamedEntity, colorIndex, 
					                                            superElevationNamedEntity.ParentSuperElevationSection.Name );
					string actualName		  = planElement.SuperElevationSpace.SuperElevationLaneEntityNameSet.GetNextAvailableName ( name, "" );
					planElement.SuperElevationSpace.SuperElevationLaneEntityNameSet.Add ( actualName, laneEntity );
				}
				else
				{	
					// Already created -- verify that it has the right color index
					if ( laneEntity.Rule != null && laneEntity.Rule.LaneColorIndex != colorIndex )
						laneEntity.Rule.LaneColorIndex = colorIndex;
				}
			}
				
			return laneEntity;
		}

		//***************************************************************************
		private static bool SuperIsAssociated ( SuperElevationNamedEntity super, CorridorRule corridorRule, IObjectSpace objectSpace )
		{
			if ( super != null && corridorRule != null && objectSpace != null )
			{
				List<PointControl> pointControls = super.GetRelatedPointControls ( objectSpace, corridorRule );
				
				if ( pointControls != null && pointControls.Count > 0 )
					return true;
			}

			return false;
		}
		
		//***************************************************************************
		private static SortedList<double,Side> FindPivotSwaps ( SuperElevationNamedEntity super )
		{
			// Records where the pivot edge changes, reading transitions in
			// SuperTransitionsSortedList order inside a BeginCompute/EndCompute pair on the parent
			// section. The first transition always gives an entry; later ones do only when
			// PivotEdge differs from the previous transition and the distance is new. Example: 100
			// Left, 150 Left, 200 Right, 250 Right, 300 Left gives 100 Left, 200 Right, 300 Left.
			SortedList<double,Side> swaps = new SortedList<double,Side>();
			
			if ( super != null )
			{
				super.ParentSuperElevationSection.BeginCompute ( true );
				
				List<SuperElevationTransitionEntity> list = new List<SuperElevationTransitionEntity> ( super.SuperTransitionsSortedList );
				
				if ( list.Count > 0 )
				{
					swaps.Add ( list[0].Distance, list[0].IsLeftEdgePivot ? Side.Left : Side.Right );
				    
					for ( int i=1; i<list.Count; i++ )
					{
						if ( list[i-1].PivotEdge.Value != list[i].PivotEdge.Value && !swaps.ContainsKey ( list[i].Distance ) )
							swaps.Add ( list[i].Distance, list[i].IsLeftEdgePivot ? Side.Left : Side.Right );
					}
				}				
				
				super.ParentSuperElevationSection.EndCompute ( );
			}
			
			return swaps;
		}
		
		//***************************************************************************
		private static string FindClosestPoint ( double offset, List<string> pointNames, SortedDictionary<double,string> pointOffsetMap )
		{
			// Returns the name from pointNames whose offset in pointOffsetMap is nearest to
			// offset; on a tie the lower offset wins, since keys are visited in ascending order.
			// Example: offset -3.4 against A at -7.0, B at -3.5 and C at 0.0 gives B. The result
			// is empty for a NaN offset, an empty name list, or no listed name present in the map.
			string closestPoint = string.Empty;
			
			if ( !double.IsNaN ( offset ) && pointNames != null && pointNames.Count > 0 )
			{
				double  found = double.MaxValue;
				
				foreach ( double key in pointOffsetMap.Keys )
				{
					if ( pointNames.Contains ( pointOffsetMap[key] ) )
					{
						double cur = Math.Abs( offset - key );
						if ( cur < found )
						{
							closestPoint = pointOffsetMap[key];
							found		 = cur;
					   }
					}
				}
			}
				
			return closestPoint;
		}
		
		//***************************************************************************
		public static List<CorridorAssociation> BuildCorridorAssociation ( SortedDictionary<string,SuperElevationSectionNamedEntity> sections, CorridorRule corridorRule, IObjectSpace objectSpace )
		{
			// Build up map of controllines to list of associable stations by side,
			// and the distance that the controlline is from the baseline.
			Dictionary<string,SuperelevationControlLine> controlLines = new Dictionary<string,SuperelevationControlLine>();
						
			// controlLines lives across all sections. A super elevation name that appears in
			// several sections therefore feeds a single control line, and the merge and
			// association passes below run again over every line gathered so far.
			List<CorridorAssociation> retVal = new List<CorridorAssociation>();
			
			// The gap is reset on each call and then derived from the station precision: 0
			// decimals gives 0.5, 1 gives 0.05, 2 gives 0.005, and anything else 0.0005. That is
			// half a unit in the last displayed decimal place.
			m_pivotGap   = 0.0005;
			
			IFormatSettingsProvider provider = FormatSettingsManager.Instance ["{8DF6E6DF-7CFF-4c3a-B34C-EB36DA62B4A1}"];
			if ( provider != null && provider.GetSettings() != null && provider.GetSettings().GetPropertyValue ( "StationPrecision" ) != null )
			{
				int stationPrecision = provider.GetSettings().GetPropertyValue ( "StationPrecision" ).IntValue;

				if ( stationPrecision == 0 )
					m_pivotGap = 0.5;
				else if ( stationPrecision == 1 )
					m_pivotGap = 0.05;
				else if ( stationPrecision == 2 )
					m_pivotGap = 0.005;
				else
					m_pivotGap = 0.0005;
			}

			// The gap is then multiplied by the MasterUnitsToMeters setting; for example, 0.005
			// with a factor of 1000 becomes 5.
			double masterUnitsToMeters = provider.GetSettings()["MasterUnitsToMeters"].DoubleValue;
			m_pivotGap				   *= masterUnitsToMeters;

			if ( sections != null )
			{
				foreach ( SuperElevationSectionNamedEntity section in sections.Values )
				{
					string start						=  string.Empty;
					string end							= string.Empty;
				
					// The section's start and end, formatted on the corridor baseline, are the
					// outer bounds of every row this section produces.
					start = GetStationFormatted ( corridorRule.BaseHorizontal as LinearEntity2dInPlan, section.StartDistance );				
					end   = GetStationFormatted ( corridorRule.BaseHorizontal as LinearEntity2dInPlan, section.EndDistance );				

					// Build up a map of template points on the current corridor that could be paired
					// with a pivot point.
					SortedDictionary<double,string> availablePivots = new SortedDictionary<double,string>();
					// availablePivots maps each template X offset to a point name in ascending
					// offset order. Names arrive in sorted order, and the first name found at a
					// given offset keeps it. pointNames holds every name.
					List<string> pointNames							= new List<string>();
					if ( corridorRule != null )
					{
						SortedDictionary<string,double> templatePoints = GetSuperPointsFromTemplate ( objectSpace, corridorRule,
							section.StartDistance, section.EndDistance );
							
						if ( templatePoints.Count > 0 )
						{					
							foreach ( string key in templatePoints.Keys )
							{
								pointNames.Add ( key );
								
								if ( !availablePivots.ContainsKey ( templatePoints[key] ) )
									availablePivots.Add ( templatePoints[key], key );
							}
							
							pointNames.Sort();
						}
					}
					
					foreach ( SuperElevationNamedEntity super in section.SuperElevationNameSet )
					{
						if ( !controlLines.ContainsKey ( super.Name ) )
						{
							controlLines.Add ( super.Name, new SuperelevationControlLine ( super.Name ) );
						}
						
						// Across sections, each offset keeps the larger magnitude; for example,
						// -3.6 followed by -7.2 keeps -7.2.
						if ( Math.Abs(controlLines[super.Name].InsideOffset) < Math.Abs(super.InsideEdgeOffset) )
							controlLines[super.Name].InsideOffset = super.InsideEdgeOffset;
							
						if ( Math.Abs(controlLines[super.Name].OutsideOffset) < Math.Abs(super.OutsideEdgeOffset) )
							controlLines[super.Name].OutsideOffset = super.OutsideEdgeOffset;

						// No need to proceed if the edge(s) already have associations.
						if ( !SuperIsAssociated ( super, corridorRule, objectSpace ) )
						{
							// Only super elevations without existing point controls add pivot
							// stations to the line.
							controlLines[super.Name].NeedsAssociation = true;
							SortedList<double,Side> pivotSwaps = FindPivotSwaps ( super );
							
							foreach ( double distance in pivotSwaps.Keys )
							{
								// Each pivot swap distance is projected onto the corridor baseline
								// geometry. A repeat at the same baseline distance with the same
								// side is ignored. A repeat with the other side is moved forward
								// in steps of 0.0001 until its key is free.
								LinearPoint pt = super.ProjectSuperStationToLinearElement ( distance, corridorRule.BaseHorizontal.PlanGeometry );
								if ( pt != null )
								{
								    double ta = pt.DistanceAlong;

								    if ( controlLines[super.Name].Stations.ContainsKey ( ta ) )
								    {
										if ( controlLines[super.Name].Stations[ta] == pivotSwaps[distance] )
											continue;
											
										while ( controlLines[super.Name].Stations.ContainsKey ( ta ) )
											ta += 0.0001;
									}
									
									controlLines[super.Name].Stations.Add ( ta, pivotSwaps[distance] );
								}
							}
						}
					}
					
					foreach ( string key in controlLines.Keys )
					{
						// Merges consecutive entries with the same side so the stations alternate
						// sides: 100 Left, 200 Left, 300 Right becomes 100 Left, 300 Right. The
						// j-- re-tests the slot that the following entry has moved into.
						for ( int j=1; j<controlLines[key].Stations.Count; j++ )
						{
							if ( controlLines[key].Stations.Values[j-1] == controlLines[key].Stations.Values[j] )
								controlLines[key].Stations.RemoveAt(j--);
						}
					}

					List<SuperelevationControlLine> leftControlLines = new List<SuperelevationControlLine>();
					List<SuperelevationControlLine> rightControlLines= new List<SuperelevationControlLine>();
					
					List<SuperelevationControlLine> lines = new List<SuperelevationControlLine> ( controlLines.Values );
					lines.Sort ( new SuperelevationControlLine.ControlLineSorter() );

					// Lines with a negative outside offset go to the left list and all others to
					// the right. After the sort, both lists run from the most negative offset to
					// the most positive.
					foreach ( SuperelevationControlLine line in lines )
					{
					    if ( line.OutsideOffset < 0.0 )
							leftControlLines.Add ( line );
						else
							rightControlLines.Add ( line );
					}

					List<string> leftSupers					= new List<string>();
					List<string> rightSupers				= new List<string>();
					
					// Get lists of template pivot names and sorted distances
					foreach ( double offsetToTemplate in availablePivots.Keys )
					{
						// A template point at offset 0 is listed on both sides. Both lists follow
						// ascending offset, so the left list runs from the outermost point inward
						// and the right list from the centre outward.
						if ( offsetToTemplate <= 0.0 )
							leftSupers.Add ( availablePivots[offsetToTemplate] );
						
						if ( offsetToTemplate >= 0.0 )
							rightSupers.Add ( availablePivots[offsetToTemplate] );
					}
														
					if ( leftControlLines.Count+1 == leftSupers.Count )
					{
						// since the number of target super points is controlline+1
						
						for ( int i=0; i<leftControlLines.Count; i++ )
						{	
							if ( leftControlLines[i].NeedsAssociation )
							{
								string pivot	= string.Empty;
								string super	= string.Empty;
								
								if ( leftControlLines[i].Stations.Count > 0 )
								{
									// The side of the first retained station decides which of the
									// two points is the pivot. Left puts the pivot on point i, the
									// one farther left, and the super point on i + 1. Right, or no
									// stations at all, puts the pivot on i + 1.
									if ( leftControlLines[i].Stations.Values[0] == Side.Left )
									{
										super		= leftSupers[i + 1];
										pivot		= leftSupers[i];
									}
									else
									{
										super		= leftSupers[i];
										pivot		= leftSupers[i + 1];
									}
								}
								else
								{
									super			= leftSupers[i];
									pivot			= leftSupers[i + 1];
								}
																
								// Add a controlline for each pivot, and one for the initial station.
								if ( leftControlLines[i].Stations.Count > 1 )
								{
									// With two or more stations, one row is written per interval.
									// Each interval after the first starts m_pivotGap past a
									// station, and the interval before it ends m_pivotGap short of
									// that station. The first interval runs from the section start
									// and the last to the section end; the first station is not
									// itself a boundary. Example: stations 100 Left and 300 Right
									// in a section 0..500 give the rows 0..300-gap and
									// 300+gap..500.
									string eachStart			= start;
									
									for ( int j=1; j<=leftControlLines[i].Stations.Count; j++ )
									{
										string eachEnd				= end;										

										// Adjust the distance -- stations come down as one value, but
										// they need to go start,end --> start,middle-gap / middle+gap,end
										if ( j < leftControlLines[i].Stations.Count )
										{
											// Station keys are distances along the baseline
											// geometry, so they are converted to base distances
											// before formatting.
											double distanceAlong	= (corridorRule.BaseHorizontal as LinearEntity2d).AdjustDistanceAlongThisToDistanceAlongBase ( leftControlLines[i].Stations.Keys[j] - m_pivotGap );
											eachEnd					= GetStationFormatted ( corridorRule.BaseHorizontal as LinearEntity2dInPlan, distanceAlong );
										}
										
										// A row is written only when both of its station strings
										// are non-empty.
										if ( !string.IsNullOrEmpty ( eachStart ) && !string.IsNullOrEmpty ( eachEnd ) )
										{
											// Because the pivot changes side at every retained
											// station, the two names swap roles from one interval
											// to the next. In this branch, odd intervals pass
											// super as the SuperPoint argument and even intervals
											// pass pivot.
											if ( j%2 == 0 )
												retVal.Add ( new CorridorAssociation ( leftControlLines[i].Name, pivot, super, eachStart, eachEnd, "1" ) );
											else
												retVal.Add ( new CorridorAssociation ( leftControlLines[i].Name, super, pivot, eachStart, eachEnd, "1" ) );
										}
											
										// Adjust the distance -- stations come down as one value, but
										// they need to go start,end --> start,middle-gap / middle+gap,end
										if ( j < leftControlLines[i].Stations.Count )
										{
											double distanceAlong	= (corridorRule.BaseHorizontal as LinearEntity2d).AdjustDistanceAlongThisToDistanceAlongBase ( leftControlLines[i].Stations.Keys[j] + m_pivotGap );
											eachStart				= GetStationFormatted ( corridorRule.BaseHorizontal as LinearEntity2dInPlan, distanceAlong );
										}										
									}
								}
								else
								{
									// A line with zero or one station gets a single row covering
									// the whole section, with super as the SuperPoint argument.
									retVal.Add ( new CorridorAssociation ( leftControlLines[i].Name, super, pivot, start, end, "1" ) );	
								}
							}
						}
					}
					else if ( leftControlLines.Count > 0 )
					{
						// Swaths don't fit the pattern.  Build a map of all possible
						// control lines with the stations at which posisble pivot points are found.
						// Find the closest match up to the pattern of leap-frogging lanes.
						
						int iIndex	= -10;
						string closest	= FindClosestPoint ( leftControlLines[leftControlLines.Count-1].InsideOffset, leftSupers, availablePivots );
						if ( !string.IsNullOrEmpty ( closest ) )
							iIndex	= leftSupers.IndexOf ( closest ) - leftControlLines.Count;
					
						for ( int i=0; i<leftControlLines.Count; i++ )
						{
							if ( leftControlLines[i].NeedsAssociation )
							{
								string pivot	= string.Empty;
								string super	= string.Empty;
								
								// An index outside the list leaves that name empty.
								// AssociateSuperToCorridor later skips every row with an empty
								// field.
								if ( iIndex+1 >= 0 )
								{
									if ( leftControlLines[i].Stations.Count > 0 )	// implies less than CL array count
									{
										// With stations, a Left first station makes point iIndex +
										// 1 the pivot and iIndex the super point. Otherwise,
										// including when there are no stations, iIndex is the
										// pivot.
										if ( leftControlLines[i].Stations.Values[0] == Side.Left )
										{
											if ( iIndex+1 < leftSupers.Count )
												pivot	= leftSupers[iIndex+1];
												
											if ( iIndex >= 0 )
												super	= leftSupers[iIndex];
										}
										else
										{
											if ( iIndex >= 0 )
												pivot	= leftSupers[iIndex];
												
											if ( iIndex+1 < leftSupers.Count )
												super	= leftSupers[iIndex+1];
										}
									}
									else	// assume equal
									{
										if ( iIndex >= 0 )
											pivot		= leftSupers[iIndex];
											
										if ( iIndex+1 < leftSupers.Count )
											super		= leftSupers[iIndex+1];
									}
								}
								
								// Add a controlline for each pivot, and one for the initial station.
								if ( leftControlLines[i].Stations.Count > 1 )
								{
									string eachStart			= start;
									
									for ( int j=1; j<=leftControlLines[i].Stations.Count; j++ )
									{
										string eachEnd				= end;										

										// Adjust the distance -- stations come down as one value, but
										// they need to go start,end --> start,middle-gap / middle+gap,end
										if ( j < leftControlLines[i].Stations.Count )
										{
											double distanceAlong	= (corridorRule.BaseHorizontal as LinearEntity2d).AdjustDistanceAlongThisToDistanceAlongBase ( leftControlLines[i].Stations.Keys[j] - m_pivotGap );
											eachEnd					= GetStationFormatted ( corridorRule.BaseHorizontal as LinearEntity2dInPlan, distanceAlong );
										}
										
										if ( !string.IsNullOrEmpty ( eachStart ) && !string.IsNullOrEmpty ( eachEnd ) )
										{
											// In this branch, odd intervals and the single-row
											// case pass pivot as the SuperPoint argument, and even
											// intervals pass super.
											if ( j%2 == 0 )
												retVal.Add ( new CorridorAssociation ( leftControlLines[i].Name, super, pivot, eachStart, eachEnd, "1" ) );
											else
												retVal.Add ( new CorridorAssociation ( leftControlLines[i].Name, pivot, super, eachStart, eachEnd, "1" ) );
										}
											
										// Adjust the distance -- stations come down as one value, but
										// they need to go start,end --> start,middle-gap / middle+gap,end
										if ( j < leftControlLines[i].Stations.Count )
										{
											double distanceAlong	= (corridorRule.BaseHorizontal as LinearEntity2d).AdjustDistanceAlongThisToDistanceAlongBase ( leftControlLines[i].Stations.Keys[j] + m_pivotGap );
											eachStart				= GetStationFormatted ( corridorRule.BaseHorizontal as LinearEntity2dInPlan, distanceAlong );
										}										
									}
								}
								else
								{
									retVal.Add ( new CorridorAssociation ( leftControlLines[i].Name, pivot, super, start, end, "1" ) );	
								}
							}

							// iIndex advances for every line, including lines that need no
							// association, which keeps each line aligned with its pair of points.
							iIndex++;
						}
					}

					// The regular right case works like the left one, with points running from the
					// centre outward, so line i again lies between points i and i + 1. A Right
					// first station puts the pivot on point i. A Left first station, or no
					// stations, puts it on i + 1.
					if ( rightControlLines.Count+1 == rightSupers.Count )
					{
						for ( int i=0; i<rightControlLines.Count; i++ )
						{							
							if ( rightControlLines[i].NeedsAssociation )
							{
								string pivot	= string.Empty;
								string super	= string.Empty;
								
								if ( rightControlLines[i].Stations.Count > 0 )
								{
									if ( rightControlLines[i].Stations.Values[0] == Side.Right )
									{
										pivot		= rightSupers[i];
										super		= rightSupers[i + 1];
									}
									else
									{
										super		= rightSupers[i];
										pivot		= rightSupers[i + 1];
									}
								}
								else
								{
									pivot			= rightSupers[i + 1];
									super			= rightSupers[i];
								}
								
								// Add a controlline for each pivot, and one for the initial station.
								if ( rightControlLines[i].Stations.Count > 1 )
								{
									string eachStart			= start;
									
									for ( int j=1; j<=rightControlLines[i].Stations.Count; j++ )
									{
										string eachEnd				= end;										

										// Adjust the distance -- stations come down as one value, but
										// they need to go start,end --> start,middle-gap / middle+gap,end
										if ( j < rightControlLines[i].Stations.Count )
										{
											double distanceAlong	= (corridorRule.BaseHorizontal as LinearEntity2d).AdjustDistanceAlongThisToDistanceAlongBase ( rightControlLines[i].Stations.Keys[j] - m_pivotGap );
											eachEnd					= GetStationFormatted ( corridorRule.BaseHorizontal as LinearEntity2dInPlan, distanceAlong );
										}
										
										if ( !string.IsNullOrEmpty ( eachStart ) && !string.IsNullOrEmpty ( eachEnd ) )
										{
											// In the right-hand branches, odd intervals and the
											// single-row case pass pivot as the SuperPoint
											// argument, and even intervals pass super.
											if ( j%2 == 0 )
												retVal.Add ( new CorridorAssociation ( rightControlLines[i].Name, super, pivot, eachStart, eachEnd, "1" ) );
											else
												retVal.Add ( new CorridorAssociation ( rightControlLines[i].Name, pivot, super, eachStart, eachEnd, "1" ) );
										}
											
										// Adjust the distance -- stations come down as one value, but
										// they need to go start,end --> start,middle-gap / middle+gap,end
										if ( j < rightControlLines[i].Stations.Count )
										{
											double distanceAlong	= (corridorRule.BaseHorizontal as LinearEntity2d).AdjustDistanceAlongThisToDistanceAlongBase ( rightControlLines[i].Stations.Keys[j] + m_pivotGap );
											eachStart				= GetStationFormatted ( corridorRule.BaseHorizontal as LinearEntity2dInPlan, distanceAlong );
										}										
									}
								}
								else
								{
									retVal.Add ( new CorridorAssociation ( rightControlLines[i].Name, pivot, super, start, end, "1" ) );	
								}
							}
						}
					}
					else if ( rightControlLines.Count > 0 )
					{
						// Swaths don't fit the pattern.  Build a map of all possible
						// control lines with the stations at which posisble pivot points are found.
						// Find the closest match up to the pattern of leap-frogging lanes.
						
						int iIndex	= -10;
						string closest	= FindClosestPoint ( rightControlLines[0].InsideOffset, rightSupers, availablePivots );
						if ( !string.IsNullOrEmpty ( closest ) )
							iIndex	= rightSupers.IndexOf ( closest );
					
						for ( int i=0; i<rightControlLines.Count; i++ )
						{							
							if ( rightControlLines[i].NeedsAssociation )
							{
								string pivot	= string.Empty;
								string super	= string.Empty;
								
								if ( iIndex >= 0 && iIndex < rightSupers.Count )	
								{
									if ( rightControlLines[i].Stations.Count > 0 )	// implies less than CL array count
									{
										// A Right first station makes point iIndex the pivot, and
										// a Left one makes iIndex + 1 the pivot. Without stations,
										// iIndex + 1 is the pivot and iIndex the super point.
										if ( rightControlLines[i].Stations.Values[0] == Side.Right )
										{
											pivot		= rightSupers[iIndex];
											
											if ( iIndex+1 < rightSupers.Count )
												super	= rightSupers[iIndex+1];
										}
										else
										{
											if ( iIndex+1 < rightSupers.Count )
												pivot	= rightSupers[iIndex+1];
												
											super		= rightSupers[iIndex];
										}
									}
									else	// assume equal
									{
										if ( iIndex+1 < rightSupers.Count )
											pivot		= rightSupers[iIndex+1];
											
										super			= rightSupers[iIndex];
									}
								}
								
								// Add a controlline for each pivot, and one for the initial station.
								if ( rightControlLines[i].Stations.Count > 1 )
								{
									string eachStart			= start;
									
									for ( int j=1; j<=rightControlLines[i].Stations.Count; j++ )
									{
										string eachEnd				= end;										

										// Adjust the distance -- stations come down as one value, but
										// they need to go start,end --> start,middle-gap / middle+gap,end
										if ( j < rightControlLines[i].Stations.Count )
										{
											double distanceAlong	= (corridorRule.BaseHorizontal as LinearEntity2d).AdjustDistanceAlongThisToDistanceAlongBase ( rightControlLines[i].Stations.Keys[j] - m_pivotGap );
											eachEnd					= GetStationFormatted ( corridorRule.BaseHorizontal as LinearEntity2dInPlan, distanceAlong );
										}
										
										if ( !string.IsNullOrEmpty ( eachStart ) && !string.IsNullOrEmpty ( eachEnd ) )
										{
											if ( j%2 == 0 )
												retVal.Add ( new CorridorAssociation ( rightControlLines[i].Name, super, pivot, eachStart, eachEnd, "1" ) );
											else
												retVal.Add ( new CorridorAssociation ( rightControlLines[i].Name, pivot, super, eachStart, eachEnd, "1" ) );
										}
											
										// Adjust the distance -- stations come down as one value, but
										// they need to go start,end --> start,middle-gap / middle+gap,end
										if ( j < rightControlLines[i].Stations.Count )
										{
											double distanceAlong	= (corridorRule.BaseHorizontal as LinearEntity2d).AdjustDistanceAlongThisToDistanceAlongBase ( rightControlLines[i].Stations.Keys[j] + m_pivotGap );
											eachStart				= GetStationFormatted ( corridorRule.BaseHorizontal as LinearEntity2dInPlan, distanceAlong );
										}										
									}
								}
								else
								{
									retVal.Add ( new CorridorAssociation ( rightControlLines[i].Name, pivot, super, start, end, "1" ) );	
								}
							}
							
							iIndex++;
						}
					}
				}
			}
			
			return retVal;
		}

		//***************************************************************************
		private static bool IsAssociated ( SuperElevationNamedEntity super, string superPoint, string pivotPoint, double start, double stop, int priority, CorridorRule corridorRule, IObjectSpace objectSpace )
		{
			// Only point controls whose range overlaps start..stop strictly are checked. A control
			// on the super point counts only at the same priority, and a different priority skips
			// that control entirely. A control on the pivot point whose reference point is the
			// super point counts regardless of priority. Names compare case-sensitively.
			if ( super != null && corridorRule != null && objectSpace != null )
			{
				List<PointControl> pointControls = super.GetRelatedPointControls ( objectSpace, corridorRule );
				
				foreach ( PointControl pc in pointControls )
				{
					if ( start < pc.StopStation && stop > pc.StartStation )
					{
						if ( string.Compare ( superPoint, pc.PointName, false ) == 0 )
						{
							if ( priority != pc.Priority )
								continue;
								
							return true;
						}
					
						if ( string.Compare ( pivotPoint, pc.PointName, false ) == 0 &&
						     string.Compare ( superPoint, pc.SuperelevationReferencePoint, false ) == 0 )
							return true;
					}
				}
			}

			return false;
		}

		//***************************************************************************
		private static DistanceDefinition GetDistanceDefinition ( CorridorRule corridorRule )
		{
			// Starts from the corridor's own start and stop definitions, with each entry formatted
			// as a station.
			DistanceAlongEntry startEntry	= DistanceAlongEntry.CreateForUI ( corridorRule.StartStation );
			startEntry.Format				= DistanceAlongEntry.FormatTypes.Station;
			DistanceAlongEntry stopEntry	= DistanceAlongEntry.CreateForUI ( corridorRule.StopStation );
			stopEntry.Format				= DistanceAlongEntry.FormatTypes.Station;
			
			return new DistanceDefinition ( corridorRule.StartDistanceDefinition, startEntry, corridorRule.EndDistanceDefinition, stopEntry );
		}
		
		//***************************************************************************
		public static PointControl AddPointControl ( SuperElevationNamedEntity super, string superPoint, string pivotPoint, 
			double adjustedStartDistance, double adjustedEndDistance, int priority, CorridorRule corridorRule )
		{
			DistanceDefinition distanceDefinition	= GetDistanceDefinition ( corridorRule );

			// Only an end that differs beyond tolerance is replaced and switched to a given
			// distance; a matching end keeps the corridor's definition.
			if ( ComparisonHelpers.DistancesNearEqual(distanceDefinition.StartDistance.Value, adjustedStartDistance) == false )
			{
				distanceDefinition.StartDistance.Value	= adjustedStartDistance;
				distanceDefinition.SetDistanceByStartDistance ( distanceDefinition.StartDistance, DistanceDefinitionMethod.GivenDistance );
			}

			if ( ComparisonHelpers.DistancesNearEqual(distanceDefinition.EndDistance.Value, adjustedEndDistance) == false )
			{
				distanceDefinition.EndDistance.Value	= adjustedEndDistance;
				distanceDefinition.SetDistanceByEndDistance ( distanceDefinition.EndDistance, DistanceDefinitionMethod.GivenDistance );
			}
			
			// The new control is vertical and of type HVControlSuper. It is bound to super,
			// controls superPoint with pivotPoint as its reference point, and has all offsets set
			// to zero. Persisting it is left to the caller.
			PointControl newPointControl				= corridorRule.AddPointControl ( distanceDefinition );
			newPointControl.Description					= string.Empty;
			newPointControl.Mode						= new OptionEntry<PointControlMode> ( PointControlMode.Vertical );
			newPointControl.ControlType					= PointControlType.HVControlSuper;
			newPointControl.Superelevation				= super;
			newPointControl.PointName					= superPoint;
			newPointControl.ReferenceFeature			= null;
			newPointControl.UseAsSecondaryAlignment		= false;
			newPointControl.Priority					= priority;
			newPointControl.HorizontalStartOffset		= 0.0;
			newPointControl.HorizontalStopOffset		= 0.0;
			newPointControl.VerticalStartOffset			= 0.0;
			newPointControl.VerticalStopOffset			= 0.0;			
			newPointControl.SuperelevationReferencePoint= pivotPoint;
			
			return newPointControl;
		}
		
		//***************************************************************************
		public static void AssociateSuperToCorridor ( SortedDictionary<string,SuperElevationSectionNamedEntity> sections, 
			List<CorridorAssociation> corridorAssociations, CorridorRule corridorRule, IObjectSpace objectSpace )
		{
			if ( objectSpace != null && corridorRule != null && sections != null )
			{
				List<PointControl> addedPoints	= new List<PointControl>();
			
				foreach ( CorridorAssociation assoc in corridorAssociations )
				{
					// Rows with any empty field are skipped, including the rows
					// BuildCorridorAssociation left without point names.
					if ( string.IsNullOrEmpty ( assoc.Name ) || string.IsNullOrEmpty ( assoc.PivotPoint ) || string.IsNullOrEmpty ( assoc.SuperPoint ) ||
					     string.IsNullOrEmpty ( assoc.StartStn ) || string.IsNullOrEmpty ( assoc.StopStn ) || string.IsNullOrEmpty ( assoc.Priority ) )
						continue;
						
					string  name			= string.Empty;			
					string	superPoint		= string.Empty;
					string 	pivotPoint		= string.Empty;
					double 	startStn		= double.NaN;
					double 	stopStn			= double.NaN; 
					int		priority		= 1;
					
					name			= (assoc.Name);
					
					superPoint		= (assoc.SuperPoint);
					pivotPoint		= (assoc.PivotPoint);
					
					string dist		= (assoc.StartStn);
					if ( !string.IsNullOrEmpty ( dist ) )
						startStn		= GetStationUnformatted ( corridorRule.BaseHorizontal as LinearEntity2dInPlan, dist );
						
					dist			= (assoc.StopStn);
					if ( !string.IsNullOrEmpty ( dist ) )
						stopStn			= GetStationUnformatted ( corridorRule.BaseHorizontal as LinearEntity2dInPlan, dist );
					
					dist			= (assoc.Priority);
					// Priority text that does not parse, or lies outside -99999..99999, falls back
					// to 1.
					if ( !string.IsNullOrEmpty ( dist ) )
					{
						if ( !int.TryParse ( dist, out priority ) || priority <= -100000 || priority >= 100000 )
							priority = 1;
					}
					
					if ( !string.IsNullOrEmpty ( name ) && !string.IsNullOrEmpty ( superPoint ) && !string.IsNullOrEmpty ( pivotPoint ) &&
						 !double.IsNaN ( startStn ) && !double.IsNaN ( stopStn ) )
					{
						// The named super elevation is looked up in every section, so each section
						// that holds that name can receive its own control.
						foreach ( SuperElevationSectionNamedEntity section in sections.Values )
						{
							if ( section.SuperElevationNameSet.ExistName ( name ) )
							{ 
								SuperElevationNamedEntity sup	= section.SuperElevationNameSet.Get ( name ) as SuperElevationNamedEntity;
								if ( sup != null )
								{
									// The super elevation's own start and end are projected onto
									// the corridor baseline and converted to base distances, and
									// the row's range is clipped to them. Example: a super
									// elevation spanning 100..400 and a row 150..500 give
									// 150..400. A row 450..500 does not overlap and is skipped.
									LinearPoint ppStart	  	= sup.ProjectSuperStationToLinearElement ( sup.StartDistance, corridorRule.BaseHorizontal.PlanGeometry );
									LinearPoint ppStop    	= sup.ProjectSuperStationToLinearElement ( sup.EndDistance, corridorRule.BaseHorizontal.PlanGeometry );
									
									if ( ppStart != null && ppStop != null )
									{
										double actualStart		= (corridorRule.BaseHorizontal as LinearEntity2d).AdjustDistanceAlongThisToDistanceAlongBase ( ppStart.DistanceAlong );
										double actualStop		= (corridorRule.BaseHorizontal as LinearEntity2d).AdjustDistanceAlongThisToDistanceAlongBase ( ppStop.DistanceAlong );
										
										if ( actualStart < stopStn && actualStop > startStn )
										{
											double adjustedStart    = actualStart < startStn ? startStn : actualStart;
											double adjustedStop 	= actualStop  > stopStn  ? stopStn  : actualStop;

											// Clipped ranges no longer than m_pivotGap are
											// dropped, so this test depends on the gap set by the
											// last BuildCorridorAssociation call.
											bool distanceValid		= ( adjustedStop - adjustedStart > m_pivotGap );
											
											if ( distanceValid && !IsAssociated ( sup, superPoint, pivotPoint, adjustedStart, adjustedStop, priority, corridorRule, objectSpace ) )
											{
												// Each new control is persisted at once; the
												// corridor rule is persisted once after every row
												// has been handled.
												PointControl addedPoint	= AddPointControl ( sup, superPoint, pivotPoint, adjustedStart, adjustedStop, priority, corridorRule );
												
												if ( addedPoint != null )
												{
													objectSpace.PersistChanges ( addedPoint );
													addedPoints.Add ( addedPoint );
												}											
											}
										}
									}
								}
							}
						}
					}
				}
			
				objectSpace.PersistChanges ( corridorRule );
			}
		}
		
		//***************************************************************************
		public struct DistanceRange
		{
			/// <summary>
			/// Plain start/stop pair used as CurveInfo's range override; nothing enforces start
			/// &lt;= stop.
			/// </summary>
			private double m_startDistance;
			private double m_stopDistance;
			
			//***************************************************************************
			public DistanceRange ( double startDistance, double stopDistance )
			{
				m_startDistance = startDistance;
				m_stopDistance  = stopDistance;
			}
			
			//***************************************************************************
			public double StartDistance
			{
				get { return m_startDistance; }
				set { m_startDistance = value; }
			}
			
			//***************************************************************************
			public double StopDistance
			{
				get { return m_stopDistance; }
				set { m_stopDistance = value; }
			}
			
			//***********************************************************************
			public class DistanceSorter : IComparer<DistanceRange>
			{	
				public int Compare ( SuperElevationHelpers.DistanceRange a, SuperElevationHelpers.DistanceRange b )
				{
					// Sorts descending by start: a range starting at 300 sorts ahead of one
					// starting at 100.
					return b.StartDistance.CompareTo ( a.StartDistance );
				}
			}
		};
		
		//***************************************************************************
		public static void ShowDebugMessage ( string briefMessage, string detailedMessage, bool openAlertBox )
		{
			// All five message helpers ignore the brief text and the alert flag and send only the
			// detailed text. Debug, plain and warning messages share the general output, errors go
			// to the error output and info goes to the status output.
			NotificationManager.OutputMessage ( detailedMessage );
		}
		
		//***************************************************************************
		public static void ShowErrorMessage ( string briefMessage, string detailedMessage, bool openAlertBox )
		{
			NotificationManager.OutputErrorMessage ( detailedMessage );
		}

		//***************************************************************************
		public static void ShowInfoMessage ( string briefMessage, string detailedMessage, bool openAlertBox )
		{
			NotificationManager.OutputStatusMessage ( detailedMessage );
		}

		//***************************************************************************
		public static void ShowMessage ( string briefMessage, string detailedMessage, bool openAlertBox )
		{
			NotificationManager.OutputMessage ( detailedMessage );
		}

		//***************************************************************************
		public static void ShowWarningMessage ( string briefMessage, string detailedMessage, bool openAlertBox )
		{
			NotificationManager.OutputMessage ( detailedMessage );
		}
		
		//***************************************************************************
		public class LogFileWriter
		{
			/// <summary>
			/// Builds an in-memory XML report under a SuperelevationCalculation root. The ToCurrent
			/// methods act on CurrentElement, which starts null and must be assigned (for example
			/// to RootElement) before they add anything; until then they return null.
			/// </summary>
			private XmlDocument m_xmlReport;
			private XmlElement m_xmlRoot;
			private XmlElement m_currentElement;
			private XmlElement m_errorHolderElement;
			
			private XmlDocument LogWriter
			{
				get { return m_xmlReport; }
			}
			
			public LogFileWriter()
			{
				m_xmlReport	= new XmlDocument();
				m_xmlRoot	= m_xmlReport.CreateElement ( "SuperelevationCalculation" );
				m_xmlReport.AppendChild ( m_xmlRoot );
			}
			
			public void Close()
			{
			}


			#region LogFileWriter Properties
			//************************************************************************ 
			private XmlDocument Logger
			{
				get { return m_xmlReport; }
			}

			public string XmlFragment
			{
				get
				{
					// The getter returns the whole document as text. The setter replaces the
					// document's content with the parsed text, and LoadXml throws on malformed
					// input.
					if ( m_xmlReport != null )
						return m_xmlReport.OuterXml;
					else
						return "";
				}
				
				set
				{
					if ( m_xmlReport != null )
						m_xmlReport.LoadXml ( value );
				}
			}

			public XmlElement RootElement
			{
				get { return m_xmlRoot; }
			}			
			
			public XmlElement CurrentElement
			{
				get { return m_currentElement; }
				set { m_currentElement = value; }
			}
			
			public XmlElement ErrorHolderElement
			{
				get { return m_errorHolderElement; }
				set { m_errorHolderElement = value; }
			}
			#endregion
			
			#region AddAttributeMethods
			//********************************************************************
			public XmlAttribute AddAttributeToCurrent ( string name, int value )
			{
				return AddAttributeToCurrent ( name, value.ToString() );
			}

			//********************************************************************
			public XmlAttribute AddAttributeToCurrent ( string name, double value )
			{
				// Doubles are written in the invariant culture, so 1.5 is always "1.5". The int
				// overload uses plain ToString.
				return AddAttributeToCurrent ( name, value.ToString ( System.Globalization.CultureInfo.InvariantCulture ) );
			}
			
			//********************************************************************
			public XmlAttribute AddAttributeToCurrent ( string name, bool value )
			{
				// Writes lowercase "true" or "false", unlike bool.ToString, which gives "True".
				if ( value )
					return AddAttributeToCurrent ( name, "true" );
				else
					return AddAttributeToCurrent ( name, "false" );
			}
			
			//********************************************************************
			public XmlAttribute AddAttributeToCurrent ( string name, string value )
			{
				// Returns null and adds nothing when there is no current element or the name is
				// empty.
				if ( m_currentElement != null && m_xmlReport != null && name != "" )
					return AddAttributeToElement ( m_currentElement, name, value );
					
				return null;
			}
			
			//********************************************************************
			public XmlAttribute AddAttributeToElement ( XmlElement element, string name, int value )
			{
				return AddAttributeToElement ( element, name, value.ToString() );
			}

			//********************************************************************
			public XmlAttribute AddAttributeToElement ( XmlElement element, string name, double value )
			{
				return AddAttributeToElement ( element, name, value.ToString ( System.Globalization.CultureInfo.InvariantCulture ) );
			}
			
			//********************************************************************
			public XmlAttribute AddAttributeToElement ( XmlElement element, string name, bool value )
			{
				if ( value )
					return AddAttributeToElement ( element, name, "true" );
				else
					return AddAttributeToElement ( element, name, "false" );
			}
			
			//********************************************************************
			public XmlAttribute AddAttributeToElement ( XmlElement element, string name, string value )
			{
				if ( element != null && m_xmlReport != null && name != "" )
				{
					// Angle brackets are replaced by hand before assigning the value. XmlAttribute
					// also escapes text when writing, so '<' ends up serialized as "&amp;lt;".
					value = value.Replace ( "<", "&lt;" );
					value = value.Replace ( ">", "&gt;" );
					
					// XmlAttributeCollection.Append replaces an attribute of the same name, so
					// adding a name twice keeps only the latest value.
					XmlAttribute newAttribute	= m_xmlReport.CreateAttribute ( name );
					newAttribute.Value			= value;
					element.Attributes.Append ( newAttribute );
					
					return newAttribute;
				}
				
				return null;
			}
			#endregion
			
			#region AddElementMethods
			//********************************************************************
			public XmlElement AddElementToCurrentElement ( string name )
			{
				if ( m_currentElement != null && m_xmlReport != null && name != "" )
				{
					XmlElement childElement = m_xmlReport.CreateElement ( name );
					m_currentElement.AppendChild ( childElement );
					
					return childElement;
				}
					
				return null;
			}
			
			//********************************************************************
			public XmlElement AddElementToElement ( XmlElement parentElement, string name )
			{
				if ( parentElement != null && m_xmlReport != null && name != "" )
				{
					XmlElement childElement = m_xmlReport.CreateElement ( name );
					parentElement.AppendChild ( childElement );
					
					return childElement;
				}
					
				return null;
			}
			
			//********************************************************************
			public void AddErrorElement ( string task, string message )
			{
				XmlElement workingElement = null;
				// Errors go under ErrorHolderElement when it is set, otherwise under
				// CurrentElement. Nothing is written when neither exists or the task argument is
				// empty. The message is stored as given, without the angle-bracket replacement
				// that AddAttributeToElement applies.
				if ( m_errorHolderElement != null )
					workingElement = m_errorHolderElement;
				else
					workingElement = m_currentElement;
					
				if ( workingElement != null && m_xmlReport != null && task != "" )
				{
					XmlElement newElement		= m_xmlReport.CreateElement ( "Error" );
					workingElement.AppendChild ( newElement );
					
					XmlAttribute taskAttribute	= m_xmlReport.CreateAttribute ( "task" );
					taskAttribute.Value			= task;
					newElement.Attributes.Append ( taskAttribute );
					
					XmlAttribute messageAttribute	= m_xmlReport.CreateAttribute ( "message" );
					messageAttribute.Value			= message;
					newElement.Attributes.Append ( messageAttribute );
				}					
			}
			#endregion
			
			#region StationMethods
			//********************************************************************
			public XmlElement AddStationElementToCurrent ( string name, double station, LinearEntity2dInPlan linearElement )
			{
				return AddStationElementToElement ( CurrentElement, name, station, linearElement );
			}

			//********************************************************************
			public XmlElement AddStationElementToElement ( XmlElement element, string name, double station, LinearEntity2dInPlan linearElement )
			{
				if ( element != null )
				{
					XmlElement stationElement = AddElementToElement ( element, name );
					AddStationAttributesToElement ( stationElement, station, linearElement );
					
					return stationElement;
				}
					
				return null;
			}
			
			//********************************************************************
			public void AddStationAttributesToElement ( XmlElement element, double station, LinearEntity2dInPlan linearElement )
			{
				double internalStation = 0.0;
				double externalStation = 0.0;
				string externalName = "";

				IFileInfo fileInfo = ServiceManager.Instance.GetService<IFileInfo>();
				// The station is divided by the ratio of UORs per meter to UORs per master unit
				// before conversion, and the internal station is multiplied back by that ratio.
				// The external values are written as converted. Example: with a ratio of 2, a
				// station of 100 is passed to ConvertStationingXml as 50.
				double uORsPerMasterUnit	= fileInfo.ActiveModelUORsPerMeter / fileInfo.ActiveModelUORsPerMasterUnit;
				
				station /= uORsPerMasterUnit;
											
				Helpers.ConvertStationingXml ( linearElement, station, ref internalStation, ref externalStation, ref externalName, true );

				AddAttributeToElement ( element, "internalStation", ( internalStation * uORsPerMasterUnit ).ToString ( System.Globalization.CultureInfo.InvariantCulture ) );
				AddAttributeToElement ( element, "externalStation", externalStation.ToString ( System.Globalization.CultureInfo.InvariantCulture ) );
				AddAttributeToElement ( element, "externalStationName", externalName );
			}
			#endregion
			
			#region XmlHelpers
			//********************************************************************
			public XmlElement FindExistingUnderCurrent ( string elementName, string searchAttribute, string searchValue )
			{
				// Searches only the direct children of CurrentElement. Returns the first child
				// with the given element name and an exact, case-sensitive attribute match, or
				// null when there is none or no current element.
				XmlElement foundElement = null;
				
				if ( m_currentElement != null )
				{
					foreach ( XmlNode childElement in m_currentElement.ChildNodes )
					{
						if ( childElement.Name == elementName )
						{
							foreach ( XmlAttribute attribute in childElement.Attributes )
							{
								if ( attribute.Name == searchAttribute &&
									 attribute.Value == searchValue )
								{
									foundElement = childElement as XmlElement;
									break;
								}
							}
							
							if ( foundElement != null )
								break;
						}
					}
				}

				return foundElement;
			}
			#endregion
		};
	}
}
