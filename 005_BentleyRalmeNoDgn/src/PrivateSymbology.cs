/*
 * Implements ISymbology by returning color, line weight and line style from private fields,
 * through virtual properties that derived classes may override.
 */
using Bentley.RalmeNo.Graphics;
using Bentley.RalmeNo.Dgn;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Dgn
    {
    class PrivateSymbology : ISymbology
        {
        /// <summary>
        /// Backing values read by the property getters; being fields, they start at zero until
        /// assigned.
        /// </summary>
        private int style;
        private uint weight;
        private uint color;

        /// <summary>
        /// Virtual, so a subclass can supply its color from another source.
        /// </summary>
        public virtual uint Color
            {
            get
                {
                return color;
                }
            set
                {
                }
            }
        public virtual uint LineWeight
            {
            get
                {
                return weight;
                }
            set
                {
                }
            }
        public virtual int LineStyle
            {
            get
                {
                return style;
                }
            set
                {
                }
            }
        }
    }
