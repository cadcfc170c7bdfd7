// Stand-in for the host's coordinate system errors (Bentley.GeoCoordinatesNET.GeoCoordinateException): ConstructorFailure
// when a coordinate system cannot be made (an unknown key name).
using System;

namespace Bentley.GeoCoordinatesNET
{
    public class GeoCoordinateException : Exception
    {
        public GeoCoordinateException(string message)
            : base(message)
        {
        }

        public class ConstructorFailure : GeoCoordinateException
        {
            public ConstructorFailure(string message)
                : base(message)
            {
            }
        }
    }
}
