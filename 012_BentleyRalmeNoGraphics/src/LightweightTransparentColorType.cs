using System;
using System.Linq;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.Graphics
{
    /// <summary>
    /// ECLightweightType for Bentley Graphics Transparent Color type.
    /// </summary>
    public class LightweightTransparentColorType : LightweightPrimitiveType
    {
        //  Supporting delegates types used by consumer to implement property values
        public delegate void ValueDelegate(out TransparentColor color, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propertyValue);
        /// <summary>
        /// The setter delegate may be null; every setter checks it first and throws ReadOnly, so a
        /// null here makes the property read-only.
        /// </summary>
        public delegate void SetDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propertyValue, TransparentColor color);

        private ValueDelegate m_valueDelegate;
        private SetDelegate m_setDelegate;

        /// <summary>
        /// The type name is the full CLR name of this class, so every instance registers under the
        /// same name.
        /// </summary>
        public LightweightTransparentColorType(ValueDelegate getDelegate, SetDelegate setDelegate) : base(typeof(LightweightTransparentColorType).ToString())
        {
            m_valueDelegate = getDelegate;
            m_setDelegate = setDelegate;
        }

        public override IECPropertyValue CreateValue(IECProperty property, IECValueContainer container)
        {
            // An index of -1 marks a value that is not an array element.
            return new LightweightValue(container as IECLightweightContainer, property as LightweightProperty, -1);
        }

        public static IECInstance GetExtendedType()
        {
            //  Create the instance of the extended type
            IECInstance instance = ECPropertyPane.CreateExtendedType(typeof(TransparentColor).ToString());

            //  Set the type converter and editor attributes.
            ECPropertyPane.SetExtendedTypeTypeConverter(instance, typeof(TransparentColorConverter));
            // The converter and editor registered here handle display and editing in the property
            // pane; both are keyed by the TransparentColor type name.
            ECPropertyPane.SetExtendedTypeWinFormUIEditor(instance, typeof(TransparentColorEditor));

            return instance;
        }

        public override Type NativeCLRType
        {
            get
            {
                return typeof(TransparentColor);
            }
        }

        public override string GetStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // Use the consumer's delegate to get the value
            m_valueDelegate(out TransparentColor c, instanceData, propertyData, arrayIndex, propVal);
            // Only R, G and B are written, so any alpha or transparency is dropped from the
            // string; white gives "[255,255,255]".
            return string.Format("[{0},{1},{2}]", c.R, c.G, c.B);
        }

        public override object GetNativeValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // Use the consumer's delegate to get the value
            m_valueDelegate(out TransparentColor c, instanceData, propertyData, arrayIndex, propVal);

            return c;
        }

        /// <summary>
        /// Expects the "[r,g,b]" form that GetStringValue writes: the first and last characters are
        /// stripped before splitting on commas. A string with fewer than three parts throws
        /// IndexOutOfRangeException, and a null value throws before any parsing.
        /// </summary>
        public override void SetStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            // If there is no delegate, we throw (property is not supposed to be settable)
            if (null == m_setDelegate)
            {
                throw new ECObjects.ECObjectsException.ReadOnly(propVal);
            }

            // Parse the string into the 3 values
            string[] literalValues = value.Substring(1, value.Length - 2).Split(',');

            // Convert values to the most convienient field type for TransparentColor (byte RGB)
            if (!byte.TryParse(literalValues[0], out byte red))
            {
                // A component that is not a byte, such as "300" or "x", becomes 0 rather than
                // failing, so "[300,10,20]" sets (0,10,20).
                red = 0;
            }

            if (!byte.TryParse(literalValues[1], out byte green))
            {
                green = 0;
            }

            if (!byte.TryParse(literalValues[2], out byte blue))
            {
                blue = 0;
            }

            // Use SetNativeValue, by way of the delegate, to set the instance's internal value from the native value.
            SetNativeValue(instanceData, propertyData, arrayIndex, propVal, TransparentColor.FromRgb(red, green, blue));
        }

        /// <summary>
        /// Even with a setter present an int is always rejected; the read-only check comes first,
        /// so read-only properties report ReadOnly rather than CantConvert.
        /// </summary>
        public override void SetIntValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
        {
            // If there is no delegate, we throw (property is not supposed to be settable)
            if (null == m_setDelegate)
            {
                throw new ECObjects.ECObjectsException.ReadOnly(propVal);
            }

            // An int cannot be converted to a TransparentColor.
            throw new ECObjects.ECObjectsException.CantConvert("int", Name);
        }

        /// <summary>
        /// The same order as SetIntValue: the read-only check runs before the conversion error.
        /// </summary>
        public override void SetDoubleValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
        {
            // If there is no delegate, we throw (property is not supposed to be settable)
            if (null == m_setDelegate)
            {
                throw new ECObjects.ECObjectsException.ReadOnly(propVal);
            }

            // A double cannot be converted to a TransparentColor.
            throw new ECObjects.ECObjectsException.CantConvert("double", Name);
        }

        /// <summary>
        /// A value that is neither TransparentColor nor System.Drawing.Color leaves colorValue at
        /// White and is still passed to the setter. A null value throws at GetType once Validate
        /// returns.
        /// </summary>
        public override void SetNativeValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, object value)
        {
            // If there is no delegate, we throw (property is not supposed to be settable)
            if (null == m_setDelegate)
            {
                throw new ECObjects.ECObjectsException.ReadOnly(propVal);
            }

            // Validate that code can handle conversion
            propVal.Validate(value);

            // Convert the value to a TransparentColor
            TransparentColor colorValue = TransparentColor.White;
            // The match is on the exact type, so subclasses and boxed look-alikes of either type
            // fall through to White.
            Type clrType = value.GetType();
            if (clrType == typeof(TransparentColor))
            {
                colorValue = (TransparentColor)value;
            }
            else if (clrType == typeof(System.Drawing.Color))
            {
                // FromArgb takes the alpha of the Color as well.
                colorValue = TransparentColor.FromArgb((System.Drawing.Color)value);
            }

            // Use the consumer's delegate to set the actual value.
            m_setDelegate(instanceData, propertyData, arrayIndex, propVal, colorValue);
        }
    }
}
