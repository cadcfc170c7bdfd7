/*
 * Gives plain type converters the same EC property value lookup from a descriptor context, passing
 * the context unchanged to ECTypeConverterHelper.GetPropertyValue.
 */
#region Using Directives

using System.ComponentModel;

using Bentley.ECObjects.Instance;

#endregion Using Directives

namespace Bentley.RalmeNo.Formatting
    {
    public abstract class BaseCustomECTypeConverter : TypeConverter
        {
        #region Protected methods
        protected IECPropertyValue GetPropertyValue(ITypeDescriptorContext context)
            {
            return ECTypeConverterHelper.GetPropertyValue(context);
            }
        #endregion Protected methods
        }
    }
