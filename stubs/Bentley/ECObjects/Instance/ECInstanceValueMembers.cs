// Stand-in for the host's typed value access on an EC instance (Bentley.ECObjects.Instance): GetString/SetString,
// GetBoolean/SetBoolean, SetAsString, GetArray/GetOrCreateArray by access string, and Clone (a new instance of the same
// class with the same values). Given as extension members over IECInstance's indexer.
namespace Bentley.ECObjects.Instance
{
    public static class ECInstanceValueMembers
    {
        extension(IECInstance instance)
        {
            public string GetString(string accessString)
            {
                IECPropertyValue value = instance[accessString];
                return value == null || value.IsNull ? null : value.StringValue;
            }

            public void SetString(string accessString, string text)
            {
                IECPropertyValue value = instance[accessString];
                if (value != null)
                    value.StringValue = text;
            }

            /// <summary>Sets a value from its text, whatever the property's type.</summary>
            public void SetAsString(string accessString, string text)
            {
                IECPropertyValue value = instance[accessString];
                if (value != null)
                    value.StringValue = text;
            }

            public bool? GetBoolean(string accessString)
            {
                IECPropertyValue value = instance[accessString];
                if (value == null || value.IsNull)
                    return null;
                if (value.NativeValue is bool)
                    return (bool)value.NativeValue;
                bool parsed;
                return bool.TryParse(value.StringValue, out parsed) ? parsed : (bool?)null;
            }

            public void SetBoolean(string accessString, bool flag)
            {
                IECPropertyValue value = instance[accessString];
                if (value != null)
                    value.NativeValue = flag;
            }

            /// <summary>The array value at the access string (null when the property is no array).</summary>
            public IECArrayValue GetArray(string accessString)
            {
                return instance[accessString] as IECArrayValue;
            }

            /// <summary>The array value at the access string; the stand-in's arrays exist as soon as they are read.</summary>
            public IECArrayValue GetOrCreateArray(string accessString)
            {
                return instance[accessString] as IECArrayValue;
            }

            /// <summary>A new instance of the same class holding the same primitive values.</summary>
            public IECInstance Clone()
            {
                IECInstance copy = instance.ClassDefinition.CreateInstance();
                foreach (Bentley.ECObjects.Schema.IECProperty property in instance.ClassDefinition)
                {
                    IECPropertyValue source = instance[property.Name];
                    IECPropertyValue target = copy[property.Name];
                    if (source != null && target != null && !source.IsNull && !(source is IECArrayValue) && !(source is IECStructValue))
                        target.NativeValue = source.NativeValue;
                }
                return copy;
            }
        }
    }
}
