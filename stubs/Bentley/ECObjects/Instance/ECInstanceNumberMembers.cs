// Stand-in for the host's typed number access on an EC instance (Bentley.ECObjects.Instance): GetInteger/SetInteger,
// GetDouble/SetDouble and GetAsString by access string (216_Signals' item types read and write their pay-item arrays so),
// given as extension members over IECInstance's indexer, beside ECInstanceValueMembers' string and flag access.
using System.Globalization;

namespace Bentley.ECObjects.Instance
{
    public static class ECInstanceNumberMembers
    {
        extension(IECInstance instance)
        {
            public int? GetInteger(string accessString)
            {
                IECPropertyValue value = instance[accessString];
                if (value == null || value.IsNull)
                    return null;
                if (value.NativeValue is int)
                    return (int)value.NativeValue;
                int parsed;
                return int.TryParse(value.StringValue, NumberStyles.Integer, CultureInfo.InvariantCulture, out parsed) ? parsed : (int?)null;
            }

            public void SetInteger(string accessString, int number)
            {
                IECPropertyValue value = instance[accessString];
                if (value != null)
                    value.NativeValue = number;
            }

            public double? GetDouble(string accessString)
            {
                IECPropertyValue value = instance[accessString];
                if (value == null || value.IsNull)
                    return null;
                if (value.NativeValue is double)
                    return (double)value.NativeValue;
                if (value.NativeValue is int)
                    return (int)value.NativeValue;
                double parsed;
                return double.TryParse(value.StringValue, NumberStyles.Float, CultureInfo.InvariantCulture, out parsed) ? parsed : (double?)null;
            }

            public void SetDouble(string accessString, double number)
            {
                IECPropertyValue value = instance[accessString];
                if (value != null)
                    value.NativeValue = number;
            }

            /// <summary>The value as text, whatever the property's type (null when it has none).</summary>
            public string GetAsString(string accessString)
            {
                IECPropertyValue value = instance[accessString];
                return value == null || value.IsNull ? null : value.StringValue;
            }
        }
    }
}
