using System;

namespace Bentley.RalmeNo.LinearGeometry
{
    // Types of spiral. 
    public enum SpiralType
    {
        /// <summary>
        /// Values 0 to 5 are the general spiral kinds, and 101 to 110 are the cubic variants; 108
        /// is not used.
        /// </summary>
        Clothoid = 0,               // Spirals-Clothoid. 
        CubicParabola = 100,        // Bound of the cubic kinds: the cubic spirals are numbered above it.
        Bloss = 1,                  // Spirals-Bloss. 
        Sinusoid = 2,               // Spirals-Sinusoid.
        Biquadratic = 3,            // Spirals-Biquadratic.
        Cosine = 4,                 // Spirals-Cosine.
        Viennese = 5,              // Spirals-Viennese. 
        Czech = 105,              // Cubic Spirals-Czech.
        NSWCubic = 101,             // Transitional Cubic-NSW.
        HalfCosine = 107,           // Spirals-HalfCosine.
        WACubic = 102,              // Spirals-WACubic. 
        MXCubic = 103,              // Cubic Spirals-MX. 
        CNCubic = 104,              // Spirals-CNCubic.
        ITCubic = 106,              // Spirals-ITCubic.
        POCubic = 109,              // Cubic Spirals-PO.
        AREMACubic = 110,           // Cubic Spirals-AREMACubic.
        // Kinds the geometry model reads.
        BessSingleSpiral = 6,
        PritatorSpiral = 7,
        WesternAustralianModified = 8,
        XSE = 9,
        Polynomial = 10,
        MinimumTransition = 11,
        ParabolicTangentBlending = 12,
    }

    // Enumeration used to specify method for decomposing a spiral (complex spiral) into smaller pieces.
    public enum StrokingMethod
    {
        ByChord = 0,                // By chord length.
        ByStep = 1,                 // By step. 
        // Names the geometry model reads.
        ByChords = ByChord,
        HorizontalPObyPO = 2,       // Plan element by plan element.
    }

    // Enumeration used to specify method to generate step when stroking by step method.
    public enum StrokingByStepMethod
    {
        Increment = 0,              // By increment.
        EqualDistance = 1,          // By equal distance.
        ByChord = 2,                // By chord length.
        // Methods the geometry model reads.
        AlwaysStrokeEndPoint = 3,
        Finegrained = 4,
        SmartBSplineStrokingEvenDistribution = 5,
    }

    /// <summary>
    /// The numbering here is separate from SpiralType; for example, CZECH is 2 here but Czech is
    /// 105 in SpiralType.
    /// </summary>
    public enum CubicParabolaType
    {
        /// <summary>
        /// Example: for X = L this gives A = 1 / (6 * R), which is independent of L.
        /// </summary>
        Normal = 1,                 // Cubic Parabola Type  A = X / (6 * R * L)
        CZECH = 2,                  // Cubic Parabola Type  A = X / (6 * R * L) + X ^ 3 / (6 * R * L ^ 3)
        NSW = 3,                    // Cubic Parabola Type  B = X / (6 * R * L) + (787 / 83) * X ^ 5 / (6 * R * L ^ 5) - (464475618 / 5726213) * X ^ 7 / (6 * R * L ^ 7)
        Australian = 4,             // Cubic Parabola Type  D = X / (6 * R * L) - 7 * X ^ 5 / (60 * R * L ^ 3) + 11 * X ^ 7 / (42 * R * L ^ 5)
        /// <summary>
        /// Example: for X = L this gives E = L / (6 * R), which is the end offset of the cubic
        /// parabola.
        /// </summary>
        MXCubic = 5,                // Cubic Parabola Type  E = X ^ 3 / (6 * L ^ 2 * R)
        CNCubic = 6,                // Cubic Parabola Type  F = X ^ 3 / (648 * R * L ^ 2) - X ^ 5 / (525600 * R ^ 2 * L ^ 3) + X ^ 7 / (127008000 * R ^ 3 * L ^ 4)
    }
}
