/*
 * Gives expandable-object converters a shared way to find the EC property value behind a
 * descriptor context, passing the context straight to ECTypeConverterHelper.GetPropertyValue.
 */
#region Using Directives

using System.ComponentModel;

using Bentley.ECObjects.Instance;

#endregion Using Directives

namespace Bentley.RalmeNo.Formatting
    {
    public abstract class BaseCustomECExpandableObjectConverter : ExpandableObjectConverter
        {
        #region Protected methods
        protected IECPropertyValue GetPropertyValue(ITypeDescriptorContext context)
            {
            return ECTypeConverterHelper.GetPropertyValue(context);
            }
        #endregion Protected methods
        }
    }
