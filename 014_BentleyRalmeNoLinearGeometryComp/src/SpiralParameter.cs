using System;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.Logging.LoggingServices;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
{
    /// <summary>
    /// Being a struct, it is copied on assignment and when passed, so setters change only that
    /// copy. A default instance holds zero in both fields.
    /// </summary>
    public struct SpiralParameter
    {
        private SpiralParameterType type;

        /// <summary>
        /// Gets or sets type of this parameter
        /// </summary>
        public SpiralParameterType Type
        {
            get { return type; }
            set { type = value; }
        }

        private double parameterValue;

        /// <summary>
        /// Gets or sets value of this parameter
        /// </summary>
        public double ParameterValue
        {
            get { return parameterValue; }
            set { parameterValue = value; }
        }
    }

}
