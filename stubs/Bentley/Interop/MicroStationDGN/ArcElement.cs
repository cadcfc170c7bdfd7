// Stand-in for the host's COM arc element (Bentley.Interop.MicroStationDGN.ArcElement): a circular or elliptical arc
// in master units; internal, as the COM Element it extends. Bentley.Host.Com.ArcElementObject implements it.
namespace Bentley.Interop.MicroStationDGN
{
    internal interface ArcElement : Element, ChainableElement
    {
        Point3d CenterPoint { get; }
        Point3d StartPoint { get; }
        Point3d EndPoint { get; }
        double PrimaryRadius { get; }
        /// <summary>Start and sweep angles in radians (a negative sweep runs clockwise).</summary>
        double StartAngle { get; }
        double SweepAngle { get; }
        double Length { get; }
    }
}
