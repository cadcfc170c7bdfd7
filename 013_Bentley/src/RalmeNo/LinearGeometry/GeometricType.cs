using System;

namespace Bentley.RalmeNo.LinearGeometry
{
    // Type of the geometric element.
    public enum GeometricType
    {
        /// <summary>
        /// Values start at 1, so a zero-initialised field holds no named member rather than
        /// Undefined.
        /// </summary>
        Undefined = 1,              // Unspecified geometric type. 

        LinearSpriral = 2,           // Linear spiral in horizontal plane.
        LinearClothoid = 3,          // Clothoid spiral in horizontal plane.
        LinearCircularArc = 4,      // Arc in the horizontal plane.
        LinearLine = 5,             // Line in horizontal plane. 
        LinearLineString = 6,       // A sequence of line points and J-bits. 
        LinearClosedLineSttring = 7,// A sequence of line points and J-bits where the first and last points are the same.

        ProfileParabola = 8,        // A parabola that lies in a vertical plane.
        ProfileLine = 9,            // A linear element that lies in the vertical plane.
        ProfileLineString = 10,     // A sequence of line points and J-bits of profile. 


        /// <summary>
        /// Values 11 to 13 are the complex kinds, each built from two or more of the primitive
        /// kinds listed in its comment.
        /// </summary>
        LinearComplex = 11,             // Two-dimensional linear element which has its own geometry (consists of two or more of the following elements: LinearGroup,  LinearLineString, LinearClothoid, LinearCircularArc, LinearSpriral or LinearLine). 
        ClosedLinearComplex = 12,       // Two-dimensional closed linear element which has its own geometry (consists of two or more of the following elements: LinearGroup,  LinearLineString,  LinearClothoid, LinearCircularArc, LinearSpriral or LinearLine).
        ProfileComplex = 13,            // Two-dimensional linear element which has its own geometry (consists of two or more of the following elements: ProfileParabola , ProfileLine or ProfileLineString). 

        /// <summary>
        /// The 3d kinds are numbered after the complex kinds, so the value order does not group 2d
        /// and 3d elements together.
        /// </summary>
        LinearLineString3d = 14,    // Three dimensional line string element.
        LinearLine3d = 15,          // Three dimensional line element.
        CompoundElment = 16,        // Compound element.

    }
}
