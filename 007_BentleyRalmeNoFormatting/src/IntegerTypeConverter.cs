using System;
using System.Globalization;
using System.ComponentModel;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.Formatting
  {
  /// <summary>
  /// Converts a Integer display value to an int value and vice-verse.
  /// </summary>
  public class IntegerTypeConverter : Int32Converter
    {
    /// <summary>
    /// Built on first use and cached for the process.
    /// </summary>
    private static IECInstance s_ExtendedType = null;
    private const string TypeName = "Civil.UserInterface.Integer";

    /// <summary>
    /// Returns Integer extended type.
    /// </summary>
    /// <returns>IECInstance containing Civil.UserInterface.Integer extended type.</returns>
    public static IECInstance GetExtendedType ()
      {
      // The lazy build has no lock.
      if (null == s_ExtendedType)
        {
        s_ExtendedType = ECPropertyPane.CreateExtendedType (TypeName);
        ECPropertyPane.SetExtendedTypeTypeConverter (s_ExtendedType, typeof (IntegerTypeConverter));
        }

      return s_ExtendedType;
      }

    /// <summary>
    /// Constructor
    /// </summary>
    public IntegerTypeConverter ()
      {
      }

    /// <summary>
    /// Converts an int value to a display value.
    /// </summary>
    /// <param name="context">An ITypeDescriptorContext object.</param>
    /// <param name="culture">A CultureInfo of the current locale.</param>
    /// <param name="value">An int value.</param>
    /// <param name="destinationType">The Type value of the Type destinationType object.</param>
    /// <returns>A display value in string type.</returns>
    public override object ConvertTo (ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
      {
      // A null value is shown as an empty string instead of going to the base converter.
      if (null == value)
        return string.Empty;

      // Strings are passed through so a text value such as the varies marker shows as it is.
      if ((destinationType == typeof (string)) && (value is string))
        return value;

      return base.ConvertTo (context, culture, value, destinationType);
      }

    /// <summary>
    /// Converts a display value to an int value
    /// </summary>
    /// <param name="context">An ITypeDescriptorContext object.</param>
    /// <param name="culture">A CultureInfo of the current locale.</param>
    /// <param name="value">A display value in string type.</param>
    /// <returns>An int value.</returns>
    public override object ConvertFrom (ITypeDescriptorContext context, CultureInfo culture, object value)
      {
      string strValue = value as string;
      // The varies marker, shown when several selected objects differ, is returned as it is
      // instead of being parsed as an int.
      if (strValue != null && strValue == ECHelper.VariesString)
        return value;

      return base.ConvertFrom (context, culture, value);
      }
    }
  }
