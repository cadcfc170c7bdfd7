/*
 * Finds the IECPropertyValue behind a descriptor context. It tries the multi-instance adapter
 * first, then the context as a property provider, then the context's property descriptor queried
 * with context.Instance. Each later step runs only while the result is still null.
 */
#region Using Directives

using System.ComponentModel;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using Bentley.EC.Controls;

#endregion Using Directives

namespace Bentley.RalmeNo.Formatting
    {
    public sealed class ECTypeConverterHelper
        {
        #region Public Static Methods

        public static IECPropertyValue GetPropertyValue(ITypeDescriptorContext context)
            {
            IECPropertyValue propVal = null;
            if (null != context)
                {
                propVal = ECMultiInstancePropertyAdapter.GetPropertyValueFromContext(context);
                }
            // The as-check already rules out a null context here, so only the third branch needs
            // its own null check.
            if (null == propVal && context as IPropertyProviderTypeDescriptorContext != null)
                {
                IPropertyProviderTypeDescriptorContext ppDesc = context as IPropertyProviderTypeDescriptorContext;
                propVal = ppDesc.PropertValue;
                }
            if (null == propVal && null != context && context.PropertyDescriptor is IPropertyProviderPropertyDescriptor)
                {
                IPropertyProviderPropertyDescriptor providerDescriptor = context.PropertyDescriptor as IPropertyProviderPropertyDescriptor;
                propVal = providerDescriptor.GetPropertValue(context.Instance);
                }

            return propVal;
            }
        #endregion Public Static Methods
        }
    }
