using System;
using Bentley.GeometryNET;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// Utility class for calculting clothoids.
    /// </summary>
    public unsafe class GpkClothoidUtil
        {
        /// <summary>
        /// Default constructor
        /// </summary>
        public GpkClothoidUtil()
            {
            }


        /// <summary>
        /// Calculate the clothoid spiral type given the signed input radii.
        /// </summary>
        /// <param name="radius1">The first signed radius.</param>
        /// <param name="radius2">The second signed radius.</param>
        /// <returns>The spiral type based on the input values..</returns>
        public static int CalculateSpiralType(double radius1, double radius2)
            {
            // Type codes: 1 means the start radius is zero, 2 means the end radius is zero, 3
            // means |R1| > |R2| in signed terms, and 4 covers everything else. A zero radius is
            // checked before the radius comparison.
            int spiralType;

            //check for spiral type. this is not so obvious given the cnv system
            if (radius1 == 0.0)
                spiralType = 1; //this is a "normal" clothoid
            else if (radius2 == 0.0)
                spiralType = 2; //this is a "reverse" normal clothoid
            else if (radius1 > radius2)
                spiralType = 3; //this is simple transition
            else
                spiralType = 4; //this is reverse transition
            return spiralType;
            }

        /// <summary>
        /// Calculate the clothoid parameter.
        /// </summary>
        /// <param name="spiralType">The spiral type.</param>
        /// <param name="length">The length.</param>
        /// <param name="radius1">The signed radius 1.</param>
        /// <param name="radius2">The signed radius 2.</param>
        /// <returns>The calculated parameter.</returns>
        public static double CalculateParameter(int spiralType, double length, double radius1, double radius2)
            {
            double result = 0.0;
            // An unknown type leaves the result at 0.
            switch (spiralType)
                {
                case 1:
                //type 1 ("normal")  case
                result = Math.Sqrt(Math.Abs(length) * radius2);
                if (length < 0.0)
                    result = -result; //signed parameter
                break;

                case 2:
                //type 2 ("reverse normal") case
                result = Math.Abs(length);
                result = Math.Sqrt(result * radius1);
                if (length < 0.0)
                    result = -result; //signed parameter
                break;

                case 3:
                case 4:
                //case 3 ("transition") and case 4 ("reverse transition") are the same
                result = (Math.Abs(length) * radius1 * radius2 / (radius1 - radius2));
                result = Math.Sqrt(Math.Abs(result));
                if (length < 0.0)
                    result = -result; //signed parameter
                break;
                }
            return result; //returns the clothoid parameter
            }

        /// <summary>
        /// Calculate the clothoid start abscissa.
        /// </summary>
        /// <param name="spiralType">The type of spiral to calculate.</param>
        /// <param name="parameter">The spiral parameter.</param>
        /// <param name="length">The length of the spiral.</param>
        /// <param name="radius1">The stating radius.</param>
        /// <returns>The clothoid start abscissa.</returns>
        public static double CalculateStartAbscissa(int spiralType, double parameter, double length, double radius1)
            {
            double lsa = 0.0;
            switch (spiralType)
                {
                case 1:
                //normal type; hangLen is zero
                lsa = 0;
                break;

                case 2:
                //reverse normal type; hangLen is the full length
                lsa = Math.Abs(length);
                break;

                case 3:
                case 4:
                //all other types; this includes 'standard' transitions
                lsa = (parameter * parameter / radius1);
                break;
                }
            return lsa;
            }

        /// <summary>
        /// Calculate the clothoid end abscissa.
        /// </summary>
        /// <param name="spiralType">The type of spiral to calculate.</param>
        /// <param name="parameter">The spiral parameter.</param>
        /// <param name="length">The length of the spiral.</param>
        /// <param name="radius2">The ending radius.</param>
        /// <returns>The clothoid end abscissa.</returns>
        public static double CalculateEndAbscissa(int spiralType, double parameter, double length, double radius2)
            {
            double lea = 0.0;
            switch (spiralType)
                {
                case 1:
                //normal type; hangLen is the full length
                lea = Math.Abs(length);
                break;

                case 2:
                //reverse normal type; hangLen is zero
                lea = 0.0;
                break;

                case 3:
                case 4:
                //all other types; this includes 'standard' transitions
                lea = (parameter * parameter / radius2);
                break;
                }
            return lea;
            }
        }

    /// <summary>
    /// Generic type Clothoid.
    /// </summary>

    public unsafe class Clothoid : Spiral, IReversible
    {
        /// <summary>
        /// ClothoidType
        /// </summary>
        protected ClothoidType m_ClothoidType;

        #region Constructors
        /// <summary>
        /// Factory Method: Makes a clothoid / spiral curve defined by start point, radii, length and start direction angle definition. 
        /// </summary>
        /// <param name="startPoint">Start point of the clothoid</param> <param name="startRadius">Start radius</param>
        /// <param name="endRadius">End radius</param>
        /// <param name="length">Length of the spiral</param>
        /// <param name="startDirection">Start tanget direction in radians</param>
        /// <param name="hand">Specifies a hand flag, Clockwise or CounterClockwise</param>
        /// <returns></returns>
        public static Clothoid Make (DPoint3d startPoint, double startRadius, double endRadius, double length, double startDirection, Hand hand)
        {
            // Make returns null rather than throwing for a non-positive length or equal radii. The
            // public constructor applies neither check.
            if (length <= 0.0)
                {
                return null;
                }

            if  (startRadius == endRadius) // current constraints of clothoid curve -- start radius and end radius cannot be equal 
                {
                return null;
                }            

            return new Clothoid (startPoint, startRadius, endRadius, length, startDirection, hand);
        }

        internal Clothoid(IBcLinearClothoid* bcClothoid, ClothoidType clothoidType) : base (bcClothoid)
        {
            bool succeeded = false;
            try
                {
                // The try/finally mirrors the Spiral constructor, releasing the native element if
                // setup fails.
                m_ClothoidType = clothoidType;
                succeeded = true;
                }
            finally
                {
                if (!succeeded)
                    Dispose (true);
                }
            }

        internal Clothoid(IBcLinearClothoid* bcClothoid) : base (bcClothoid)
        {
            bool succeeded = false;
            try
                {
                // Wrappers built without an explicit type default to Normal.
                m_ClothoidType = ClothoidType.Normal;
                succeeded = true;
                }
            finally
                {
                if (!succeeded)
                    Dispose (true);
                }
            }

        internal Clothoid(IBcLinearSpiral* bcSpiral): base (bcSpiral)
        {
            bool succeeded = false;
            try
                {
                m_ClothoidType = ClothoidType.Normal;
                succeeded = true;
                }
            finally
                {
                if (!succeeded)
                    Dispose (true);
                }
            }
        /// <summary>
        /// Protected constructor for use in derived clases where no initialization is to be performed.
        /// </summary>
        protected Clothoid ()
        {
        }

        /// <summary>
        /// Creates a clothoid / spiral curve defined by start point, radii, length and start direction angle definition. 
        /// </summary>
        /// <param name="startPoint">Start point of the clothoid</param>
        /// <param name="startRadius">Start radius</param>
        /// <param name="endRadius">End radius</param>
        /// <param name="length">Length of the spiral</param>
        /// <param name="startDirection">Start tanget direction in radians</param>
        /// <param name="hand">Specifies a hand flag, Clockwise or CounterClockwise</param>
        public Clothoid(DPoint3d startPoint, double startRadius, double endRadius, double length, double startDirection, Hand hand)
            :base (startPoint, startRadius, endRadius, length, startDirection, SpiralType.Clothoid, hand)
        {
        }
        #endregion
        #region Methods
        /// <summary>
        /// Property that returns ClothoidType.
        /// </summary>
        public virtual ClothoidType ClothoidType
        {
            get{ return m_ClothoidType; }
        }
        /// <summary>
        /// Property: Returns Clothoid Parameter.
        /// </summary>
        public double Parameter
        {
            // The parameter is the spiral's Constant as computed natively.
            get { return Constant; }
        }
        /// <summary>
        /// Type spiral -- uses the ClothoidType
        /// </summary>
        public override SpiralType SpiralType
        {
            // This always reports Clothoid, whatever m_ClothoidType holds.
            get { return SpiralType.Clothoid; }
        }

        /// <summary>
        /// Calculates the lcoal coordinates at the clothoid starting at origin at start point
        /// </summary>
        /// <param name="t">distance along instrinsic path (parameter)</param>
        /// <returns></returns>
        public DPoint3d GetLocalCoordinatesAtParameter(double t)
            {
            DPoint3d globalClothoidStart = this.GetPointAtParameterOffset(t, 0.0).Coordinates;
            // The result is the point at t minus the intrinsic point, so it points from the
            // clothoid origin toward the sampled point.
            return (DPoint3d)DPoint3d.Subtract(globalClothoidStart, IntrinsicPoint);
            }
        #endregion
        /// <summary>
        /// Copy the spiral - to be used instead of the copy constructor in derived classes, if needed.
        /// </summary>
        /// <returns>Clone of the spiral</returns>
        protected override LinearElement CloneInternal()
            {
                // Cloning loses m_ClothoidType, because the new wrapper defaults to Normal.
                return new Clothoid (GetSpiralClone ());
            }

        /// <summary>
        /// Reverse the orientation of the Clothoid. 
        /// </summary>
        public override void Reverse()
            {
                base.Reverse();
            }

        /// <summary>
        /// Visitor Pattern Accept
        /// </summary>
        /// <param name="visitor"><see cref="LinearElementVisitor"/></param>
        public override void Accept (LinearElementVisitor visitor)
            {
                visitor.Visit (this);
            }
        }
    }
