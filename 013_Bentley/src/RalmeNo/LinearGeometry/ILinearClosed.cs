using System.Runtime.InteropServices;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    // Interface that is implemented by all classes that support closed linear. 
    public interface ILinearClosed
    {
        // True if the geometry's points are ordered clockwise.
        bool IsClockWise { [return: MarshalAs(UnmanagedType.U1)] get; } 
        // Returns approximate area by computing the signed area of the polyface constructed from the stroking with given tolerance.
        double GetBestApproximatedArea(double strokingTolerance);
        // Returns approximate area by computing the signed area of the polyface constructed from the stroking with given tolerance.
        double GetBestApproximatedArea(double strokingTolerance, double tol);
    }
}
