using System;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.Logging.LoggingServices;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
{
    /// <summary>
    /// As a struct, assigning or passing it copies both fields, so setters affect only that copy. A
    /// default instance holds zero in each.
    /// </summary>
    public struct TangentParameter
    {
        private TangentParameterType type;

        /// <summary>
        /// Gets or sets tangent parameter type
        /// </summary>
        public TangentParameterType Type
        {
            get { return type; }
            set { type = value; }
        }

        private double parameterValue;

        /// <summary>
        /// Gets or sets tangent parameter value
        /// </summary>
        public double ParameterValue
        {
            get { return parameterValue; }
            set { parameterValue = value; }
        }
    }

}
