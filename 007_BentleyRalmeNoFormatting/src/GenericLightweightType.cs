using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Design;

using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.UI;
using Bentley.Collections;

namespace Bentley.RalmeNo.Formatting
  {
  /// <summary>
  /// Represents an extended data type in ECObjects. This ECLightweightType
  /// can be used to read or set values of a particular managed data type
  /// by creating an extended type in the containig ECSchema.
  /// </summary>
  /// <typeparam name="T">The lightweight type you wish to wrap</typeparam>
  public class GenericLightweightType<T> : LightweightPrimitiveType
    {
    /// <summary>
    /// Static per closed generic type, so only the first instance for each T created through the
    /// two-argument constructor is registered with ECObjects.
    /// </summary>
    private static bool s_registered = false;
    /// <summary>
    /// Either delegate may be null; a null set delegate makes every setter throw ReadOnly.
    /// </summary>
    private ValueDelegate m_valueDelegate;
    private SetDelegate m_setDelegate;

    /// <summary>
    /// An instance of this method is passed in to this class when
    /// it is constructed. It defines how to get the value for
    /// this type from the given instance and property data.
    /// </summary>
    /// <param name="entry">Out parameter. The value to return.</param>
    /// <param name="instanceData">The enclosing instance of the custom type</param>
    /// <param name="propertyData">Property data that is optional for custom type, but required by some subclasses of LightweightType</param>
    /// <param name="arrayIndex">The index of the value to get.</param>
    /// <param name="propertyValue">The IECPropertyValue of the custom type property (can be null)</param>
    public delegate void ValueDelegate (out T entry, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propertyValue);

    /// <summary>
    /// An instance of this method is passed in to this class when
    /// it is constructed. It defines how to set the value for
    /// the object type from the given instance and property.
    /// </summary>
    /// <param name="instanceData">The enclosing instance of the custom type</param>
    /// <param name="propertyData">Property data that is optional for custom type, but required by some subclasses of LightweightType</param>
    /// <param name="arrayIndex">The index of the value to set.</param>
    /// <param name="propertyValue">The IECPropertyValue of the custom type property (can be null)</param>
    /// <param name="value">The value to set.</param>
    public delegate void SetDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propertyValue, T value);

    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="propertyName">The name of the extended type.</param>
    /// <param name="getDelegate">
    /// An instance of this method is passed in to this class when
    /// it is constructed. It defines how to get the value for
    /// this type from the given instance and property.
    /// </param>
    /// <param name="setDelegate">
    /// An instance of this method is passed in to this class when
    /// it is constructed. It defines how to set the value for
    /// the object type from the given instance and property.
    /// </param>
    public GenericLightweightType (string propertyName, ValueDelegate getDelegate, SetDelegate setDelegate)
      : base (propertyName)
      {
      // This constructor never registers the type, whatever name it is given.
      m_valueDelegate = getDelegate;
      m_setDelegate = setDelegate;
      }

    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="getDelegate">
    /// An instance of this method is passed in to this class when
    /// it is constructed. It defines how to get the value for
    /// this type from the given instance and property.
    /// </param>
    /// <param name="setDelegate">
    /// An instance of this method is passed in to this class when
    /// it is constructed. It defines how to set the value for
    /// the object type from the given instance and property.
    /// </param>
    public GenericLightweightType (ValueDelegate getDelegate, SetDelegate setDelegate)
      : base (typeof (T).FullName)
      {
      // The check and the assignment are not atomic, so two threads constructing at once could
      // both register.
      if (!s_registered)
        {
        // Registers this first instance; later instances of the same T are never registered.
        ECObjects.ECObjects.AddInstalledType (typeof (T).FullName, this);
        s_registered = true;
        }

      m_valueDelegate = getDelegate;
      m_setDelegate = setDelegate;
      }     

    /// <summary>
    /// Gets an extended type instance for populating a custom
    /// ECPropertyDescriptor
    /// </summary>
    /// <returns></returns>
    public static IECInstance GetExtendedType ()
      {
      // Uses typeof(T).ToString() as the name, which for most types matches the FullName used in
      // registration.
      IECInstance extendedType = ECPropertyPane.CreateExtendedType (typeof (T).ToString ());

      TypeConverter tc = System.ComponentModel.TypeDescriptor.GetConverter (typeof (T));
      // TypeDescriptor returns at least the default converter, so this branch normally runs.
      if (tc != null)
        ECPropertyPane.SetExtendedTypeTypeConverter (extendedType, tc.GetType ());

      var editor = System.ComponentModel.TypeDescriptor.GetEditor(typeof(T),typeof(System.Drawing.Design.UITypeEditor)) ;
      // The editor is attached only when T declares a UITypeEditor.
      if (editor != null)
        ECPropertyPane.SetExtendedTypeWinFormUIEditor (extendedType, editor.GetType ());

      return extendedType;
      }

    /// <summary>
    /// Gets the managed CLR type of the extended type
    /// </summary>
    public override Type NativeCLRType
      {
      get { return typeof (T); }
      }

    /// <summary>
    /// Overrides IECType.GetNativeValue
    /// </summary>
    /// <param name="instanceData"></param>
    /// <param name="propertyData"></param>
    /// <param name="arrayIndex"></param>
    /// <param name="propVal"></param>
    /// <returns></returns>
    public override object GetNativeValue (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
      {
      T value;

      // The get delegate is called with no null check, so a type built without one fails here.
      m_valueDelegate (out value, instanceData, propertyData, arrayIndex, propVal);
      return value;
      }

    /// <summary>
    /// Overrides IECType.GetStringValue
    /// </summary>
    /// <param name="instanceData"></param>
    /// <param name="propertyData"></param>
    /// <param name="arrayIndex"></param>
    /// <param name="propVal"></param>
    /// <returns></returns>
    public override string GetStringValue (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
      {
      object value = GetNativeValue (instanceData, propertyData, arrayIndex, propVal);
      if (value != null)
        return value.ToString ();
      // A null native value is shown as an empty string, not as "null".
      return "";
      }

    /// <summary>
    /// Overrides IECType.SetDoubleValue.  Not supported by this type
    /// </summary>
    /// <param name="instanceData"></param>
    /// <param name="propertyData"></param>
    /// <param name="arrayIndex"></param>
    /// <param name="propVal"></param>
    /// <param name="value"></param>
    public override void SetDoubleValue (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
      {
      // With no set delegate the error is ReadOnly; otherwise it reports that doubles cannot be
      // converted, since only native and string sets are supported.
      if (null == m_setDelegate)
        throw new ECObjectsException.ReadOnly (propVal);
      throw new ECObjectsException.CantConvert ("double", Name);
      }

    /// <summary>
    /// Overrides IECType.SetIntValue. Not supported by this type
    /// </summary>
    /// <param name="instanceData"></param>
    /// <param name="propertyData"></param>
    /// <param name="arrayIndex"></param>
    /// <param name="propVal"></param>
    /// <param name="value"></param>
    public override void SetIntValue (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
      {
      // Same rule as SetDoubleValue: ReadOnly when no set delegate, otherwise CantConvert.
      if (null == m_setDelegate)
        throw new ECObjectsException.ReadOnly (propVal);
      throw new ECObjectsException.CantConvert ("int", Name);
      }

    /// <summary>
    /// Overrides IECType.SetNativeValue.  Invokes the SetDelegate defined by the constructor
    /// </summary>
    /// <param name="instanceData"></param>
    /// <param name="propertyData"></param>
    /// <param name="arrayIndex"></param>
    /// <param name="propVal"></param>
    /// <param name="value"></param>
    public override void SetNativeValue (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, object value)
      {
      if (null == m_setDelegate)
        throw new ECObjectsException.ReadOnly (propVal);
      // Validation runs before the cast, so rejected values never reach the cast or the delegate.
      propVal.Validate (value);

      // Throws InvalidCastException when the value is not a T.
      T val = (T) value;
      m_setDelegate.Invoke (instanceData, propertyData, arrayIndex, propVal, val);
      }

    /// <summary>
    /// Overrides IECType.SetStringValue.  Invokes the SetDelegate defined by the constructor
    /// after trying to convert the given string value to the apporpriate managed type.
    /// </summary>
    /// <param name="instanceData"></param>
    /// <param name="propertyData"></param>
    /// <param name="arrayIndex"></param>
    /// <param name="propVal"></param>
    /// <param name="value"></param>
    public override void SetStringValue (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
      {
      T val;

      if (null == m_setDelegate)
        throw new ECObjectsException.ReadOnly (propVal);

      try
        {
        //if property is enumeration, use Enum parsing
        if (typeof (T).IsEnum && Enum.IsDefined (typeof (T), value))
          {
          val = (T) Enum.Parse (typeof (T), value);
          }
        else
          {
          // ChangeType converts using the current culture and needs T to be IConvertible.
          val = (T) Convert.ChangeType (value, typeof (T));
          }

        m_setDelegate.Invoke (instanceData, propertyData, arrayIndex, propVal, val);
        return;
        }
      catch { }
      throw new ECObjectsException.CantConvert ("string", Name);
      }
    }
  }
