using Bentley.ECSystem;
using Bentley.Logging;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET.Structs;
using System;
using System.Windows;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
{
    /// <summary>
    /// Specifies the chamfer construction parameter.
    /// </summary>
    public struct ChamferParameter
    {
        /// <summary>
        /// Being a struct, it is copied on assignment, so setting Type or ParameterValue on a copy
        /// leaves the original unchanged. A default instance holds type value 0 and 0.0.
        /// </summary>
        private ChamferParameterType type;
        private double parameterValue;

        /// <summary>
        /// Gets or sets the chamfer parameter type.
        /// </summary>
        public ChamferParameterType Type { get { var result = type; return result; } set { type = value; } }
        /// <summary>
        /// Gets or sets the chamfer parameter value.
        /// </summary>
        public double ParameterValue { get { var result = parameterValue; return result; } set { parameterValue = value; } }
    }

    }
