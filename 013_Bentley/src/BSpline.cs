using System;
using System.Collections;
using System.Runtime.InteropServices;

using Bentley.GeometryNET;
using Bentley.Logging; 
using Bentley.EC.Persistence.Query;
using Bentley.EC.Persistence; 

namespace Bentley
    {
    namespace RalmeNo
        {
        namespace LinearGeometry
            {
            /// <summary> Represents a pole and its weight in a B-spline curve
            /// </summary>
            public class Pole
                {
                /// The coordinates of the pole
                public DPoint3d Coordinates;

                /// The weight of the pole
                public double Weight;

                /// <summary> Constructor for a pole
                /// </summary>
                /// <param name="Coordinates">The coordinates</param>
                /// <param name="Weight">The weight</param>
                public Pole(DPoint3d Coordinates, double Weight)
                    {
                    // The parameter names shadow the fields, so the this qualifier is required for
                    // the assignments to reach the fields.
                    this.Coordinates = Coordinates;
                    this.Weight = Weight;
                    }
                }

            /// <summary> A read-only collection of poles and their weights for a B-spline curve
            /// </summary>
            public partial class BSplinePoleCollection : System.Collections.ReadOnlyCollectionBase
                {
                /// This property is not available or in use
                private Pole this[int index]
                    {
                    get
                        {
                        // Each stored item is cast to Pole, so an item of any other type would
                        // throw InvalidCastException here.
                        return ((Pole)InnerList[index]);
                        }
                    }
                }

            /// <summary> A set of optional parameters to control how a B-spline will be created by interpolation.
            /// </summary>
            public class BSplineParameters
                {
                /// <summary>
                /// These flags record whether a radius was set explicitly, since a radius of zero
                /// alone cannot tell set from unset.
                /// </summary>
                private bool m_hasStartRadius;
                private bool m_hasEndRadius;
                private double m_startTangent;
                private double m_endTangent;
                private double m_startRadius;
                private double m_endRadius;

                /** Constructor for a parameter containing tangents.
                 * @param startTangent The start tangent.
                 * @param endTangent The end tangent.
                 */
                public BSplineParameters(double startTangent, double endTangent)
                    {
                    // Radii are left at zero with their flags cleared; only the property setters
                    // turn a radius on.
                    m_startTangent = startTangent;
                    m_endTangent = endTangent;

                    // The flags are already false by default; setting them here states plainly
                    // that this constructor supplies tangents only.
                    m_hasStartRadius = false;
                    m_hasEndRadius = false;
                    }

                /** Gets or sets the radius to use at the start of the B-spline.
                 */
                public double StartRadius
                    {
                    get
                        {
                        return m_startRadius;
                        }
                    set
                        {
                        // Any assignment, including zero, marks the start radius as present;
                        // nothing clears the flag once it is set.
                        m_startRadius = value;
                        m_hasStartRadius = true;
                        }
                    }

                /** Gets or sets the radius to use at the end of the B-spline.
                 */
                public double EndRadius
                    {
                    get
                        {
                        return m_endRadius;
                        }
                    set
                        {
                        // Any assignment, including zero, marks the end radius as present; nothing
                        // clears the flag once it is set.
                        m_endRadius = value;
                        m_hasEndRadius = true;
                        }
                    }

                /** Gets or sets the start tangent.
                 */
                public double StartTangent
                    {
                    get
                        {
                        return m_startTangent;
                        }
                    set
                        {
                        // Changing a tangent leaves both radius flags untouched, so tangents and
                        // radii can be set together.
                        m_startTangent = value;
                        }
                    }

                /** Gets or sets the end tangent.
                  */
                public double EndTangent
                    {
                    get
                        {
                        return m_endTangent;
                        }
                    set
                        {
                        m_endTangent = value;
                        }
                    }

                /** Gets whether the parameter has a specific start radius for the B-spline.
                 * @return
                 *	True if the parameter has a specific start radius, otherwise false.
                 */
                public bool HasStartRadius
                    {
                    // Marshalled as a single byte to match a one-byte bool on the unmanaged side.
                    [return: MarshalAs(UnmanagedType.U1)]
                    get
                        {
                        return m_hasStartRadius;
                        }
                    }

                /** Gets whether the parameter has a specific end radius for the B-spline.
                  * @return
                  *	True if the parameter has a specific end radius, otherwise false.
                 */
                public bool HasEndRadius
                    {
                    [return: MarshalAs(UnmanagedType.U1)]
                    get
                        {
                        return m_hasEndRadius;
                        }
                    }
                }

            /// <summary> Represents a linear B-spline in Civil Infrastructure (%Cif)
            /// </summary>
            public partial class BSpline : LinearElement, IReversible
                {
                unsafe private Bentley.Cif.LinearGeometry.IBcLinearBSpline* GetUnmanaged()
                    {
                    // The returned pointer refers to memory owned by this managed object.
                    Bentley.Cif.LinearGeometry.IBcLinearBSpline* pUnmanaged = Module1.mp(getBcLinearEl());
                    // Keeps this object reachable until the pointer is obtained, so the finalizer
                    // cannot release the unmanaged element mid-call.
                    System.GC.KeepAlive(this);

                    return pUnmanaged;
                    }

                /** Creates a B-spline through an array of points by cubic interpolation.
                  * @param points An array of points through which the B-spline will pass.
                  * @param tangents Contains the tangents to use at either end of the B-spline or an explicit tangent at every point. 
                  * @param closedCurve whether the curve is closed.
                  * @param colinearTangents whether colinear Tangents.
                  * @param chordLenTangents whether chord len Tangents.
                  * @param naturalTangents whether natural Tangents.
                  */
                public static BSpline CreateByCubicInterpolation(DPoint3d[] points, DVector3d[] tangents, [MarshalAs(UnmanagedType.U1)] bool closedCurve, [MarshalAs(UnmanagedType.U1)] bool colinearTangents, [MarshalAs(UnmanagedType.U1)] bool chordLenTangents, [MarshalAs(UnmanagedType.U1)] bool naturalTangents)
                    {
                    // Tangents may hold two end tangents or one tangent per point; the arrays pass
                    // to the constructor unchanged, with no length check here.
                    return new BSpline(points, tangents, closedCurve, colinearTangents, chordLenTangents, naturalTangents);
                    }

                /// <summary> Creates a B-spline through an array of points with radius boundary conditions (at start and end points of the B-spline)
                /// </summary>
                /// <param name="points">the points through which the B-spline will pass</param>
                /// <param name="tangents">the tangents</param>
                /// <param name="endsRadius">the radii at the start and end of the B-spline</param>
                /// <param name="closedCurve">whether the curve is closed</param>
                /// <returns>A linear B-spline through the points with radius boundary conditions.</returns>
                public static BSpline CreateByCubicInterpolationWithCurvature(DPoint3d[] points, DVector3d[] tangents, double[] endsRadius, [MarshalAs(UnmanagedType.U1)] bool closedCurve)
                    {
                    // endsRadius holds the start and end radii, in that order as documented; its
                    // length is not checked here.
                    return new BSpline(points, tangents, endsRadius, closedCurve);
                    }

                /// <summary> Accepts a visitor to handle a linear element
                /// </summary>
                /// <param name="visitor">The visitor</param>
                override public void Accept(LinearElementVisitor visitor)
                    {
                    visitor.Visit(this);
                    }

                /// <summary> Gets a read-only collection of poles that define this linear B-spline
                /// </summary>
                public unsafe BSplinePoleCollection PoleCollection
                    {
                    get
                        {
                        // Each access builds a new collection over the current unmanaged element
                        // rather than caching one.
                        BSplinePoleCollection collection = new BSplinePoleCollection(GetUnmanaged());

                        return collection;
                        }
                    }

                /// <summary>
                /// Removes near-duplicate points from the base result, because stroking a B-spline
                /// can return coincident points.
                /// </summary>
                public override LinearPointCollection GetLinearPointCollectionBySelection(PointSelectionOption pointSelection, double linearStroking, double curveStroking, double centroidStroking, double duplicatedPointsTolerance)
                    {
                    LinearPointCollection linearPointCollection = base.GetLinearPointCollectionBySelection(pointSelection, linearStroking, curveStroking, centroidStroking, duplicatedPointsTolerance);
                    // The base call may return null; null is passed back to the caller unchanged
                    // rather than treated as an error.
                    if (null != linearPointCollection)
                        {
                        // Uses the same tolerance that was passed to the base call, so both stages
                        // agree on what counts as a duplicate point.
                        linearPointCollection.RemoveDuplicates(duplicatedPointsTolerance);
                        }

                    return linearPointCollection;
                    }
                }
            }
        }
    }
