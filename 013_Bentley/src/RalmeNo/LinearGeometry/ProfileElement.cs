using System.Runtime.InteropServices;
using Bentley.GeometryNET;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry
    {
    /// <summary>
    /// Referenced by objects which override Z.Plan's linear element implementation, such as ProfileLines, ProfileParabolas and ProfileComplexes.
    /// </summary>
    public abstract unsafe partial class ProfileElement : LinearElement
    {
        /// <summary>
        /// Returns unmanaged object pointer
        /// </summary>
        /// <returns></returns>
        protected virtual IBcVLinearEl * getBcVLinearEl()
            {
            // Subclasses may override this to return a different view of the native element; the
            // two accessors below both go through it.
            return (IBcVLinearEl *) this.getBcLinearEl();
            }

        /// <summary>
        /// Gets NativeElement of ProfileElement.
        /// </summary>
        /// <returns></returns>
        internal IBcVLinearEl* GetNativeElement()
            {
            return this.getBcVLinearEl();
            }

        /// <summary>
        /// Gets native element of ProfileElement, useful to ProfileComplex type.
        /// </summary>
        /// <returns></returns>
        public IBcVLinearEl* GetNativeVElement()
        {
            return this.getBcVLinearEl();
        }

        /// <summary>
        /// Protected constructor for use in derived clases where no initialization is to be performed.
        /// </summary>
        protected ProfileElement()
            {
            }

        /// <summary>
        /// Gets the projected length.
        /// </summary>
        public virtual double ProjectedLength
            {
            get
                {
                // This call is virtual, so a subclass such as ProfileParabola can compute its own
                // length instead.
                return IBcVLinearEl_ProjectedLength (this.getBcVLinearEl());
                }
            }

        /// <summary>
        /// DeltaX is the projected length.
        /// </summary>
        public double DeltaX
            {
            get
                {
                // Unlike ProjectedLength, this always asks the native engine and ignores any
                // override, so the two can differ in a subclass.
                return IBcVLinearEl_ProjectedLength (this.getBcVLinearEl());
                }
            }

        /// <summary>
        /// Returns True if the element is defined at X.
        /// </summary>
        /// <param name="x"></param>
        /// <returns></returns>
        [return: MarshalAs (UnmanagedType.U1)]
        public virtual bool IsDefinedAtX (double x)
            {
            // All the single-argument helpers below forward with the default tolerance
            // Base.__TOL__.
            return IsDefinedAtX(x, Base.__TOL__);
            }

        /// <summary>
        /// Returns the curvature.
        /// </summary>
        /// <param name="x"></param>
        /// <returns></returns>
        public Curvature GetCurvatureAtX (double x)
            {
            return GetCurvatureAtX (x, Base.__TOL__);
            }

            /// <summary>
            /// Returns the points crossing the specified Y.
            /// </summary>
            /// <param name="y"></param>
            /// <returns></returns>
            public LinearPointCollection GetPointsAtY (double y)
            {
            return GetPointsAtY (y, Base.__TOL__);
            }

        /// <summary>
        /// Gets a LinearPointCollection containing high or low points (or both).
        /// </summary>
        /// <param name="mode">Select high points, low points or both.</param>
        /// <param name="endPoints">Include end points of line, string, spiral and parabola.</param>
        /// <returns>Linear Point Collection</returns>
        public LinearPointCollection GetHighLowPoints(ProfileHighLowPointMode mode, [MarshalAs(UnmanagedType.U1)] bool endPoints)
        {
            return GetHighLowPoints(mode, endPoints, Base.__TOL__);
        }

        /// <summary>
        /// Creates a ProfileElement object; this may be ProfileLine, ProfileParabola or ProfileComplex if passing more than two points.
        /// </summary>
        /// <param name="startStation">Starting station</param>
        /// <param name="endStation">End station</param>
        /// <param name="tSZPoint">an array of SZ points to construct profile element</param>
        /// <returns></returns>
        public static ProfileElement Create1(double startStation,double endStation,DPoint3d[] tSZPoint)
        {
            // Depending on the number of points passed, the result may be a line, a parabola or a
            // complex, so callers should check the runtime type.
            return CreateByStartStationEndStationPassThruPoints (startStation,endStation,tSZPoint);
        }
        /// This method will extend or trim the begin of the profile by projecting the given point onto the beginning of the profile object. The extended
        /// or trimmed object will be returned.
        /// Note: if a Complex profile is passed in, the segments will be added or trimmed; otherwise a complex will be constructed and returned.
        /// <returns></returns>
        public ProfileElement ExtendOrTrimBeginByPointByVerticalProjection(DPoint3d extPoint)
            {
            // The result may be a new object or a complex rather than this element, so callers
            // should use the returned value.
            return ExtendOrTrimBeginByPointByVerticalProjection (extPoint, Base.__TOL__);
            }

        /// This method will extend or trim the end of the profile by projecting the given point onto the end of the profile object. The extended
        /// or trimmed object will be returned.
        /// Note: if a Complex profile is passed in, the segments will be added or trimmed; otherwise a complex will be constructed and returned.
        /// <returns></returns>
        public ProfileElement ExtendOrTrimEndByPointByVerticalProjection(DPoint3d extPoint)
            {
            return ExtendOrTrimEndByPointByVerticalProjection (extPoint, Base.__TOL__);
            }
        /// <summary>
        ///  Retrieve all line vertices in this profile element.
        /// </summary>
        ///<returns>If its a line, list of points; otherwise null</returns>
        public virtual DPoint3d[] LineStringVertices
        {
            get
            {
                // Only line-based profile types override this; every other profile element reports
                // no vertices by returning null.
                return null;
            }
        }
    }
    }
