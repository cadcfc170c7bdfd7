using Bentley.RalmeNo.Common;
using System;

namespace Bentley.RalmeNo.LinearGeometry
{
    // The direction of the stationing reference line in the horizontal plane.
    public enum Hand
    {
        /// <summary>
        /// The values are signs, -1 and +1, so a signed angle or offset can be multiplied by the
        /// hand directly.
        /// </summary>
        CounterClockwise = -1,   // Compass Direction is counterclockwise.
        Clockwise        =  1,   // Compass Direction is clockwise.
        Left             = -1,   // Turning left is counterclockwise.
        Right            =  1,   // Turning right is clockwise.
        Minus            = -1,   // Negative sign.
        Plus             =  1,   // Positive sign.
        None             =  0,   // No direction.
        Unknown          =  0,   // No direction.
        BackLeft         = -2,   // Left of the back element.
        BackRight        =  2    // Right of the back element.
    }

    // Direction of curvature.
    public enum CurvatureBend
    {
        /// <summary>
        /// Several names share a value, so converting a value back to a name gives only one of the
        /// aliases; compare values, not names.
        /// </summary>
        Left = -1,
        CounterClockwise = -1,
        AntiClockwise = -1,
        /// <summary>
        /// Zero means no curvature, which matches a line having zero signed curvature.
        /// </summary>
        Straight = 0,
        None = 0,
        Right = 1,
        Clockwise = 1,
    }

    /// <summary>
    /// Members are bit flags; the composite members are sums of single bits and can be combined
    /// with bitwise OR.
    /// </summary>
    [Flags]
    public enum ConnectionPointTypes
    {
        Spiral_Spiral_SameCurvatureSign = 1,        // Connection point at the beginning or end of a spiral that connects to another spiral, both with the current curvature sign.
        Spiral_Spiral_ReverseCurvatureSign = 2,     // Connection point at the beginning or end of a spiral that connects to another spiral, both with a reverse curvature sign.
        /// <summary>
        /// Equals SameCurvatureSign | ReverseCurvatureSign (1 + 2), so it matches a spiral-spiral
        /// joint whatever the curvature signs are.
        /// </summary>
        Spiral_Spiral = 3,                          // Connection point at the beginning or end of a spiral that connects to another spiral.
        Spiral_Line = 4,                            // Connection point at the beginning or end of a spiral that connects to a line.
        Spiral_CircularArc = 8,                     // Connection point at the beginning or end of a spiral that connects to a circular arc.
        Line_Spiral = 16,                           // Connection point at the beginning or end of a line that connects to a spiral.
        CircularArc_Spiral = 32,                    // Connection point at the beginning or end of a circular arc that connects to a spiral.
        Curve_Curve_ReverseCurvatureSign = 64,      // Connection point at the beginning or end of a circular arc that connects to another circular arc, both with reverse curvature sign.
        Curve_Curve_SameCurvatureSign = 128,        // Connection point at the beginning or end of a circular arc that connects to another circular arc, both with the same curvature sign.
        /// <summary>
        /// Equals 64 + 128 = 192, so it matches either arc-arc joint kind.
        /// </summary>
        Curve_Curve = Curve_Curve_ReverseCurvatureSign + Curve_Curve_SameCurvatureSign,     // Connection point at the beginning or end of a circular arc that connects to another circular arc.
        Line_Curve = 256,                           // Connection point at the beginning or end of a line that connects to a circular arc.
        Curve_Line = 512,                           // Connection point at the beginning or end of a circular arc that connects to a line.
        Line_Line = 1024,                           // Connection point at the beginning or end of a line that connects to another line.
        Start = 2048,                               // Connection point at start.
        End = 4096,                                 // Connection point at end.
        LineStringInternal = 8192,                  // Connection point at point of line string or shape that is not the start or end.
        /// <summary>
        /// int.MaxValue sets every bit, so masking with it keeps any combination of the flags
        /// above.
        /// </summary>
        All = int.MaxValue,                         // All connection points of a multi-component.
    }

    /// <summary>
    /// Bit layout mirrors ConnectionPointTypes up to 8192, so shared members have the same numeric
    /// values in both enums.
    /// </summary>
    [Flags]
    public enum HorizontalControlPointTypes
    {
        Spiral_Spiral_SameCurvatureSign = 1,        // Connection point at the beginning or end of a spiral that connects to another spiral, both with the current curvature sign.
        Spiral_Spiral_ReverseCurvatureSign = 2,     // Connection point at the beginning or end of a spiral that connects to another spiral, both with a reverse curvature sign.
        Spiral_Spiral = 3,                          // Connection point at the beginning or end of a spiral that connects to another spiral.
        Spiral_Line = 4,                            // Connection point at the beginning or end of a spiral that connects to a line.
        Spiral_CircularArc = 8,                     // Connection point at the beginning or end of a spiral that connects to a circular arc.
        Line_Spiral = 16,                           // Connection point at the beginning or end of a line that connects to a spiral.
        CircularArc_Spiral = 32,                    // Connection point at the beginning or end of a circular arc that connects to a spiral.
        Curve_Curve_ReverseCurvatureSign = 64,      // Connection point at the beginning or end of a circular arc that connects to another circular arc, both with reverse curvature sign.
        Curve_Curve_SameCurvatureSign = 128,        // Connection point at the beginning or end of a circular arc that connects to another circular arc, both with the same curvature sign.
        Curve_Curve = Curve_Curve_ReverseCurvatureSign + Curve_Curve_SameCurvatureSign,     // Connection point at the beginning or end of a circular arc that connects to another circular arc.
        Line_Curve = 256,                           // Connection point at the beginning or end of a line that connects to a circular arc.
        Curve_Line = 512,                           // Connection point at the beginning or end of a circular arc that connects to a line.
        Line_Line = 1024,                           // Connection point at the beginning or end of a line that connects to another line.
        Start = 2048,                               // Connection point at start.
        End = 4096,                                 // Connection point at end.
        LineStringInternal = 8192,                  // Connection point at point of line string or shape that is not the start or end.
        /// <summary>
        /// int.MaxValue already sets the Curve_PI and All_PI bits, so testing a value against it
        /// matches PI flags as well as connection flags.
        /// </summary>
        All_Connections = int.MaxValue,             // All connection points of a multi-component.
        /// <summary>
        /// Curve_PI uses 65536 and All_PI uses 32768, so the two PI bits are out of ascending
        /// order; keep these values if the members are reordered.
        /// </summary>
        Curve_PI = 65536,                           // The Pl of a curved line string.
        All_PI = 32768,                             // All PI of curved line string.
    }

    /// <summary>
    /// Each member is one bit, from 1 &lt;&lt; 0 up to 1 &lt;&lt; 11, so any set of profile point
    /// kinds fits in one int mask.
    /// </summary>
    [Flags]
    public enum VerticalControlPointTypes
    {
        High_Point       = 1 << 0,    // Highest point on an element. 
        Low_Point        = 1 << 1,    // Low point on an element.
        StartEnd_Point   = 1 << 2,    // Start and End point of an element.  
        Curve_PI         = 1 << 3,    // Profile curve.
        Line_Curve       = 1 << 4,    // Grade to curve connection point of profile. 
        Curve_Line       = 1 << 5,    // Curve to grade connection point of profile. 
        SagCurve_PI      = 1 << 6,    // Sag curve. 
        CrestCurve_PI    = 1 << 7,    // Crest curve. 
        Line_SagCurve    = 1 << 8,    // Grade to sag curve connection point. 
        Line_CrestCurve  = 1 << 9,    // Grade to Crest curve connection point. 
        SagCurve_Line    = 1 << 10,   // Sag curve to grade connection point. 
        CrestCurve_Line  = 1 << 11,   // Crest curve to grade connection point. 
    }

    /// <summary>
    /// Despite the Flags attribute, most values are ordinals such as 3, 5 and 7, which overlap the
    /// bits of other members; OR-ing two labels produces another label's value.
    /// </summary>
    [Flags]
    public enum ControlPointLabelTypes
    {
        None = 0,
        /// <summary>
        /// The labels from SCS through POT follow the connection kinds of
        /// HorizontalControlPointTypes in the same order, but they are numbered 1 to 11 instead of
        /// by bit.
        /// </summary>
        SCS = 1,                      // Connection point at the beginning or end of a spiral that connects to another spiral, both with the current curvature sign.
        SRS = 2,                      // Connection point at the beginning or end of a spiral that connects to another spiral, both with a reverse curvature sign.
        ST  = 3,                      // Connection point at the beginning or end of a spiral that connects to a line.
        SC  = 4,                      // Connection point at the beginning or end of a spiral that connects to a circular arc.
        TS  = 5,                      // Connection point at the beginning or end of a line that connects to a spiral.
        CS  = 6,                      // Connection point at the beginning or end of a circular arc that connects to a spiral.                        
        PRC = 7,                      // Connection point at the beginning or end of a circular arc that connects to another circular arc, both with reverse curvature sign.
        PCC = 8,                      // Connection point at the beginning or end of a circular arc that connects to another circular arc, both with the same curvature sign.
        PC  = 9,                      // Connection point at the beginning or end of a circular arc that connects to another circular arc.
        PT  = 10,                     // Connection point at the beginning or end of a line that connects to a circular arc.
        POT = 11,                     // Connection point at the beginning or end of a circular arc that connects to a line.
        Start = 12,                   // Connection point at start.
        End = 13,                     // Connection point at end.
        Poly = 14,                    // Connection point at polyline internal point.
        VHP = 20,                     // Vertical high point.                               
        VLP = 21,                     // Vertical low point.                       
        VPC = 22,                     // Vertical point of curve.                            
        VPT = 23,                     // Vertical point of tangent.                    
        PROFILESTART = 24,            // Profile start.       
        PROFILEEND = 25,              // Profile end.       
        VPI = 30,                     // Vertical point of intersection.     
        VPI_Arc = 31,                 // Vertical point of intersection arc.
        Parabola = 32,                // Parabola.
        HPI = 40,                     // Horizontal point of intersection. 
        HPI_Arc = 41,                 // Horizontal point of intersection arc. 
        HPI_Spiral = 42,              // Horizontal point of intersection spiral. 
        SS = 60,                      // Station offset profile.   
        CC = 61,                      // Cut Cant.   
        PVCC = 62,                    // Point of vertical cut cant.     
        PVRC = 63,                    // Point of vertical reverse cant.    
        POVT = 64,                    // Point of vertical tangent.            
        POVC = 65,                    // Point of vertical curve.             
        Cogo = 66,                    // Cogo.                          
        Offset = 67,                  // Offset.                     
        POC = 68,                     // Point of crossover.  
        POS = 69,                     // Point of superelevation transition. 
        SPI = 70,                     // Spiral Point of intersection. 
        /// <summary>
        /// The Equation values, 50 to 52, sit between the cant labels (60 and up) and the
        /// point-of-intersection labels (40 and up), so the number ranges are not in declaration
        /// order.
        /// </summary>
        Equation = 50,                // Equation                           
        Equation_Ahead = 51,          // Equation forward                            
        Equation_Back = 52,           // Equation back                             
        Dynamic = 100                 // Dynamic                            
    }
}
