using System;
using System.Runtime.InteropServices;
using Bentley.GeometryNET;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry
    {
    public unsafe partial class Spiral : LinearPrimitive, IReversible
        {
        /// <summary>
        /// Both accessors cast the same native element pointer, so they are only meaningful when
        /// the native object really is of the requested interface.
        /// </summary>
        internal IBcLinearSpiral* GetUnmanagedSpiral()
            {
            return (IBcLinearSpiral *) this.getBcLinearEl();
            }
        internal IBcLinearClothoid* GetUnmanagedClothoid()
            {
            return (IBcLinearClothoid*) this.getBcLinearEl();
            }

        /// <summary>
        /// Constructs a Spiral.
        /// </summary>
        /// <param name="startPoint">2D point to which the spiral will start</param>
        /// <param name="startRadius">Signed spiral startRadius</param>
        /// <param name="endRadius">Signed spiral endRadius</param>
        /// <param name="lengthAlongSpiral">Signed spiral lengthAlongSpiral</param>
        /// <param name="startAngle">Angle (in radian) of the tangent at the origin of the spiral (relative to the positive x axis) </param>
        /// <param name="type">Spiral type (Transition, Clothoid, Italian, Bloss, Biquadractic, Sinusoid, WeinerBogen, Australian, Arema, Serpentine0)</param>
        /// <param name="hand">Hand flag (Clockwise or CounterClockwise)</param>
        public Spiral (DPoint3d startPoint, double startRadius, double endRadius, double lengthAlongSpiral, double startAngle, SpiralType type, Hand hand)
            {
            bool succeeded = false;
            try
                {
                // Callers may pass radii with either sign; the magnitude is kept and the sign is
                // then set from the hand flag alone.
                startRadius = (Math.Abs (startRadius));
                endRadius = (Math.Abs (endRadius));
                if (hand == Hand.CounterClockwise)
                    {
                    // Only finite, nonzero radii are negated for counterclockwise spirals, so zero
                    // and radii of 1e+38 or more keep a positive sign. For example, 200 becomes
                    // -200, while 0 stays 0.
                    if (startRadius < 1e+38 && 0.0 < startRadius)
                        startRadius = -startRadius;
                    if (endRadius < 1e+38 && 0.0 < endRadius)
                        endRadius = -endRadius;
                    }

                // A nonzero native result means the type or values were rejected, and the
                // constructor then throws instead of returning a half-built spiral.
                if (InitializeSpiral(startPoint, startRadius, endRadius, lengthAlongSpiral, startAngle, (Int32)type) != 0)
                    throw new System.Exception ("This constructor does not handle this type of spiral or the spiral values are invalid.");
                succeeded = true;
                }
            finally
                {
                // If anything threw before success was recorded, the native element is released
                // here so it cannot outlive the failed construction.
                if (!succeeded)
                    Dispose (true);
                }
            }

        /// <summary>
        /// Protected constructor for use in derived clases where no initialization is to be performed.
        /// </summary>
        protected Spiral()
            {
            }

        /// <summary>
        /// Copy the spiral - to be used instead of the copy constructor in derived classes, if needed.
        /// </summary>
        /// <returns>Clone of the spiral</returns>
        protected override LinearElement CloneInternal()
            {
            // The clone wraps a native copy in a new Spiral, so a subclass that needs its own type
            // has to override this method.
            return new Spiral(this.GetSpiralClone());
            }

        /// <summary>
        /// Visitor Pattern Accept
        /// </summary>
        /// <param name="visitor"><see cref="LinearElementVisitor"/></param>
        public override void Accept (LinearElementVisitor visitor)
            {
            visitor.Visit (this);
            }

        /// <summary>
        /// Reverse the orientation of the spiral. 
        /// </summary>
        public virtual void Reverse()
            {
            // The clothoid reverse call is used for every spiral type because the underlying
            // element is handed over as-is.
            IBcLinearClothoid_ReverseIt(this.getBcLinearEl());
            }

        /// <summary>
        /// Creates a Spiral object.
        /// </summary>
        /// <param name="startPoint">2D point to which the spiral will start</param>
        /// <param name="startRadius">Signed spiral startRadius</param>
        /// <param name="endRadius">Signed spiral endRadius</param>
        /// <param name="lengthAlongSpiral">Signed spiral lengthAlongSpiral</param>
        /// <param name="startAngle">Angle of the tangent at the origin of the spiral, relative to the positive x axis</param>
        /// <param name="type">Spiral type</param>
        /// <param name="hand">Hand flag, Clockwise or CounterClockwise</param>
        public static Spiral Create1 (DPoint3d startPoint, double startRadius, double endRadius, double lengthAlongSpiral, double startAngle, SpiralType type, Hand hand)
        {
                return CreateByStartPointStartRadiusEndRadiusLengthStartAngleTypeHand (startPoint, startRadius, endRadius, lengthAlongSpiral, startAngle, type, hand);
        }

        
        /// <summary>
        /// Check if the given Spiral type is a Cubic Parabola type of spiral.
        /// </summary>
        /// <param name="type">Spiral type.</param>
        /// <returns>True, if the spiral is Cubic Parabola type.</returns>
        [return: MarshalAs (UnmanagedType.U1)]
        public static bool IsCubicParabola (SpiralType type) { return type > SpiralType.CubicParabola; }
        /// <summary>
        /// Check if the given Spiral type is a Cubic type of spiral.
        /// </summary>
        /// <param name="spiType">Spiral type.</param>
        /// <returns>True, if the spiral type is a cubic spiral (cubic parabola and Type1Cubic).</returns>
        [return: MarshalAs (UnmanagedType.U1)]
        public static bool IsCubicType (SpiralType spiType)
            {
            // Every enum value ordered at or after CubicParabola counts as cubic, so any new enum
            // member must be placed with that ordering in mind.
            return (spiType >= SpiralType.CubicParabola);
            }
        }
    }
