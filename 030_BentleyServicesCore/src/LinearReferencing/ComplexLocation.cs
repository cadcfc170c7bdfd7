using System;

namespace Bentley.Services.Core.LinearReferencing
{
    /// <summary>A location given by an anchor location and a final location; its offset is the plan distance between them.</summary>
    public class ComplexLocation
    {
        public SimpleLocation AnchorLocation { get; set; }
        public SimpleLocation FinalLocation { get; set; }

        public double Offset
        {
            get
            {
                if (AnchorLocation == null || FinalLocation == null)
                    return double.NaN;
                double dx = FinalLocation.Point.X - AnchorLocation.Point.X, dy = FinalLocation.Point.Y - AnchorLocation.Point.Y;
                return Math.Sqrt(dx * dx + dy * dy);
            }
        }
    }
}
