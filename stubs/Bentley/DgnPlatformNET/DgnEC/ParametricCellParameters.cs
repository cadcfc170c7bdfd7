// Stand-in for the host's parameter values of a placed parametric cell (the IDgnECInstance ParametricCellElement.Parameters
// gives): a double value per parameter definition (access string), read from the cell; WriteTo puts them on a cell.
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public sealed class ParametricCellParameters : IDgnECInstance
    {
        /// <summary>Listeners of value changes (the stand-in tells only a lightweight instance's listeners).</summary>
        public event ECPropertyValueChangedHandler ECPropertyValueChanged;

        private readonly Element cell;
        private readonly IECInstance values;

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

        public Element Element
        {
            get { return cell; }
        }

        public IECClass ClassDefinition
        {
            get { return values.ClassDefinition; }
        }

        public IECPropertyValue this[string propertyName]
        {
            get { return values[propertyName]; }
        }

        public IECPropertyValue GetPropertyValue(string propertyName)
        {
            return values.GetPropertyValue(propertyName);
        }

        public IEnumerator<IECPropertyValue> GetEnumerator()
        {
            return ClassDefinition.Select(p => values.GetPropertyValue(p.Name)).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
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
