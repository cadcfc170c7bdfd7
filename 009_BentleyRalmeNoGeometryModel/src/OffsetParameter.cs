using System;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
    {
    //OffsetParameter - self explanatory classs cates for Offset
    public class OffsetParameter : SignedDistanceParameter
        {
        //Constructor of OffsetParameter containing a forbidden dependent-only-on-type default constructor
        protected OffsetParameter ()   {}
        internal static OffsetParameter Create ()
            {
            return new OffsetParameter ();
            }

        //Public contstructor that intializes the Offset
        public OffsetParameter (double offset) : base (offset) { }

        public double Offset {get { return Distance;} set { Distance = value;}}
        /// <summary>
        /// The side is the sign of the distance, as 1 or -1. A zero offset
        /// counts as side 1.
        /// </summary>
        public Side  Side { get { return Distance < 0 ? (Side)(-1) : (Side)1;} set {Distance = AbsoluteOffset * (int)value;}}
        /// <summary>
        /// The current side is kept when a new magnitude is set. For example, an offset of -3 set
        /// to 5 becomes -5.
        /// </summary>
        public double AbsoluteOffset { get { return Math.Abs (Distance);} set {Distance = value * (int)Side;}}
        }
    }
