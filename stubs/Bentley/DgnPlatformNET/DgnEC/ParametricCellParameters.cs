// Stand-in for the host's parameter values of a placed parametric cell (the IDgnECInstance ParametricCellElement.Parameters
// gives): a double value per parameter definition (access string), read from the cell; WriteTo puts them on a cell.
using System.Collections.Generic;
using System.Globalization;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public sealed class ParametricCellParameters : Bentley.Host.EC.HostDgnECValueInstance
    {
        private readonly Element cell;

        internal ParametricCellParameters(Element cell, IList<ParameterDefinition> definitions)
        {
            this.cell = cell;
            ECClass ecClass = new ECClass("ParametricCellParameters");
            foreach (ParameterDefinition definition in definitions)
                ecClass.Add(new ECProperty(definition.AccessString, ECObjects.ECObjects.DoubleType));
            values = ecClass.CreateInstance();
            foreach (ParameterDefinition definition in definitions)
                values.GetPropertyValue(definition.AccessString).DoubleValue = cell.Data.Number(ParametricCellMembers.ParameterPrefix + definition.AccessString);
        }

        public override Element Element
        {
            get { return cell; }
        }

        /// <summary>Puts the values on the cell.</summary>
        internal StatusInt WriteTo(Element target)
        {
            foreach (IECProperty property in ClassDefinition)
            {
                IECPropertyValue value = values.GetPropertyValue(property.Name);
                if (!value.IsNull)
                    target.Data.SetNumber(ParametricCellMembers.ParameterPrefix + property.Name, double.Parse(value.StringValue, CultureInfo.InvariantCulture));
            }
            return StatusInt.Success;
        }
    }
}
