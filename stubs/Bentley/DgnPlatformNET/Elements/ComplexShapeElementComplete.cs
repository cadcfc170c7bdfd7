// Stand-in for the host's ComplexShapeElement.AddComponentComplete (216_Signals, 099_BraviLia): ends the chain of
// components, closing it back to its first point; an empty shape is an error.
namespace Bentley.DgnPlatformNET.Elements
{
    public static class ComplexShapeElementComplete
    {
        public static StatusInt AddComponentComplete(this ComplexShapeElement shape)
        {
            var points = shape.Data.Points;
            if (points.Count == 0)
                return StatusInt.Error;
            if (points[points.Count - 1].Distance(points[0]) > 1e-9)
                points.Add(points[0]);
            return StatusInt.Success;
        }
    }
}
