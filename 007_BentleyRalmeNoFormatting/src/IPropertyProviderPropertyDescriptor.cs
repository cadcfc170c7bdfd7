using System;
using System.ComponentModel;

using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// The interface for a <see cref="PropertyDescriptor"/> that gets values from an <see cref="IECPropertyValue"/>..
    /// </summary>
    /// <remarks>
    /// 	<para>
    /// For example, to create a property provider for a <see cref="System.Type">Type</see> called Foo, just write a class that inherits from <see cref="PropertyDescriptor"/> and implements
    /// this interface.  Foo should implement <see cref="IValueProvider"/>, and then associate Foo and MyFooPropertyProvider:
    /// <code>
    /// TypeDescriptor.AddAttribute (typeof (Foo), MyFooPropertyProvider);
    /// </code> 
    /// </para>
    /// <para>
    /// For more information on Property providers, see <see cref="IValueProvider"/>.
    /// </para>
    /// <para>
    /// For an example showing how classes that implement IValueProvider can be associated with Type Converters, see 
    /// <see cref="Loader"/>.
    /// </para>
    /// </remarks>     
    public interface IPropertyProviderPropertyDescriptor
        {
        /// <summary>
        /// Gets the current value of the property for the BCGEPropertyGrid and IECPropertyGridControl to display.
        /// <para>
        /// This method probably looks something like this:
        /// <code>
        /// object val = instance.GetValue( PropertyName ).NativeValue;
        /// </code>
        /// or
        /// <code>
        /// IECPropertyValue val = instance.GetValue( PropertyName );
        /// </code>
        /// depending on how direct the workspace provide interface is.
        /// </para>
        /// </summary>
        /// <param name="component">The property value container.  This value must currently be of type IECInstance or IECPropertyValue.</param>
        /// <returns>The current value of the property.</returns>
        IECPropertyValue GetPropertValue (object component);
        }
    }
