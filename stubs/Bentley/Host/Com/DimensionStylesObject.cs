// Stand-in for the host's COM dimension style collection of a design file: its dimension styles by name.
using System;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed partial class DimensionStylesObject : DimensionStyles, global::MicroStationDGN.DimensionStyles
    {
        private readonly DesignData design;

        internal DimensionStylesObject(DesignData design)
        {
            this.design = design;
        }

        public DimensionStyle Item(string Name)
        {
            if (Name == null || !design.Properties.ContainsKey(DimensionStyleObject.Prefix + Name))
                throw new ArgumentException("Dimension style " + Name + " not found");
            return new DimensionStyleObject(Name);
        }
    }
}
