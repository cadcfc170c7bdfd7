using System;
using Bentley.ECObjects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using static Bentley.ECObjects.ECObjectsException;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// Registers and implements Bentley.GeometryNET.DTransform3d as a native type from a lightweight object.
    ///</summary>
    public class LightWeightDTransform3dType : LightweightPrimitiveType
    {
        #region public and subscriber-specific methods
        /// <summary>
        /// A delegate to retrieve a DTransform3d value from a lightweight object.
        /// </summary>
        /// <param name="instanceData">The native instance containing the DTransform3d value</param>
        /// <param name="propertyData">The native data structure of the DTransform3d value</param>
        /// <param name="arrayIndex">If the value is part of array, this will be the non-negative index, otherwise it will be -1</param>
        /// <param name="propValue">The property value to be retrieved</param>
        public delegate void ValueDelegate(out DTransform3d transform3d,
                                            object instanceData,
                                            object propertyData,
                                            int arrayIndex,
                                            IECPropertyValue propValue);

        /// <summary>
        /// A delegate to set a DTransform3d value for a lightweight object.
        /// </summary>
        /// <param name="instanceData">The native instance containing the DTransform3d value</param>
        /// <param name="propertyData">The native data structure of the DTransform3d value</param>
        /// <param name="arrayIndex">If the value is part of array, this will be the non-negative index, otherwise it will be -1</param>
        /// <param name="propValue">The property value to be set</param>
        /// <param name="value">The new value to set</param>
        public delegate void SetDelegate (
            object instanceData,
            object propertyData,
            int arrayIndex,
            IECPropertyValue propValue,
            ref DTransform3d value);
        #endregion

        #region Private state
        /// <summary>
        /// Supplied per instance by the caller. A null set delegate makes every setter throw
        /// ReadOnly.
        /// </summary>
        private ValueDelegate m_valueDelegate;
        private SetDelegate m_setDelegate;
        /// <summary>
        /// Shared by all instances, so only the first instance constructed is passed to
        /// AddInstalledType. Later instances keep their own delegates but are not registered.
        /// </summary>
        private static bool s_registered = false;
        #endregion

        /// <summary>
        /// Creates a native C# type for the specified value delegates and registers it with ECObjects if not
        /// already registered. This type implementation handles the IECBinaryFormattable interface for all subclasses.
        /// </summary>
        /// <param name="getDelegate">A delegate to retrieve a value from a lightweight object</param>
        /// <param name="setDelegate">A delegate to set a value for a lightweight object</param>
        public LightWeightDTransform3dType (
                        ValueDelegate getDelegate,
                        SetDelegate setDelegate)
            : base ("Bentley.GeometryNET.DTransform3d")
        {
            if (!s_registered)
            {
                Bentley.ECObjects.ECObjects.AddInstalledType("Bentley.GeometryNET.DTransform3d", this);
                s_registered = true;
            }
            m_valueDelegate = getDelegate;
            m_setDelegate = setDelegate;
        }

        /// <summary>
        /// C# Type of the native value.
        /// </summary>
        ///<returns> Bentley.GeometryNET.DTransform3d </returns>
        public override Type NativeCLRType
        {
            get { return typeof (DTransform3d); }
        }

        /// <summary>
        /// Creates an IECPropertyValue for the specified instance within this native type.
        /// </summary>
        /// <param name="property">The no-value IECProperty for which to create a value</param>
        /// <param name="container">The IECValueContainer that this value belongs to</param>
        /// <returns>An IECPropertyValue for the specified instance within this native type.</returns>
        public override IECPropertyValue CreateValue(IECProperty property, IECValueContainer container)
        {
            // An index of -1 marks a value that is not part of an array.
            return new LightweightBinaryFormattableValue ((IECLightweightContainer) container, (LightweightProperty) property, -1);
        }

        ///<summary>
        ///Retrieves a DTransform3d value from the lightweight object and converts it to its string representation.
        ///</summary>
        public override string GetStringValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            DTransform3d value;
            m_valueDelegate (out value, instanceData, propertyData, arrayIndex, propVal);
            // Only the translation is written; the three rows are left out. SetStringValue never
            // parses this back.
            return String.Format ("{0},{1},{2}", value.Translation.X, value.Translation.Y, value.Translation.Z);
        }

        ///<summary>
        ///Retrieves a DTransform3d value from the lightweight object.
        ///</summary>
        public override object GetNativeValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            DTransform3d value;
            m_valueDelegate (out value, instanceData, propertyData, arrayIndex, propVal);
            return value;
        }

        ///<summary>
        ///Attempts to convert the given string to a DTransform3d value and then set it to the lightweight object.
        ///</summary>
        /// <exception cref="ECObjects.ECObjectsException.CantConvert">This method cannot convert a string to a DTransform3d</exception>
        public override void SetStringValue (
                        object instanceData, object propertyData, int arrayIndex,
                        IECPropertyValue propVal, string value)
        {
            // Always throws, with or without a set delegate.
            throw new CantConvert ("string", Name);
        }

        ///<summary>
        ///Attempts to convert an int value to a DTransform3d value and then set it to the lightweight object.
        ///</summary>
        /// <exception cref="ECObjects.ECObjectsException.CantConvert">This method cannot convert an int to a DTransform3d</exception>
        /// <exception cref="ECObjects.ECObjectsException.ReadOnly">A ReadOnly exception will be thrown
        /// if this property doesn’t have a setter delegate, since it may still be convertible to a string
        /// value and we want to give the most meaningful exception in that case.
        /// </exception>
        public override void SetIntValue (
                        object instanceData, object propertyData, int arrayIndex,
                        IECPropertyValue propVal, int value)
        {
            if (null == m_setDelegate)
                throw new ReadOnly (propVal);
            throw new CantConvert ("int", Name);
        }

        ///<summary>
        ///Attempts to convert a double value to a DTransform3d value and then set it to the lightweight object.
        ///</summary>
        /// <exception cref="ECObjects.ECObjectsException.ReadOnly">A ReadOnly exception will be thrown
        /// if this property doesn’t have a setter delegate, since it may still be convertible to a string
        /// value and we want to give the most meaningful exception in that case.
        /// </exception>
        /// <exception cref="ECObjects.ECObjectsException.CantConvert">This method cannot convert a double to a DTransform3d</exception>
        public override void SetDoubleValue (
                        object instanceData, object propertyData, int arrayIndex,
                        IECPropertyValue propVal, double value)
        {
            if (null == m_setDelegate)
                throw new ReadOnly (propVal);
            throw new CantConvert ("double", Name);
        }

        ///<summary>
        ///Sets the native DTransform3d value to the lightweight object.
        ///</summary>
        /// <exception cref="ECObjects.ECObjectsException.ReadOnly">A ReadOnly exception will be thrown
        /// if this property doesn’t have a setter delegate.
        /// </exception>
        public override void SetNativeValue(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, object value)
        {
            if (null == m_setDelegate)
                throw new ReadOnly(propVal);
            // Validation runs before the unboxing cast. The cast accepts only a boxed DTransform3d
            // and throws for null or any other type.
            propVal.Validate(value);
            DTransform3d dTransform3d = (DTransform3d)value;
            // The delegate receives a reference to this local copy. Anything it changes there is
            // not read back.
            m_setDelegate(instanceData, propertyData, arrayIndex, propVal, ref dTransform3d);
        }

        #region internal classes
        internal class LightweightBinaryFormattableValue : LightweightValue, IECBinaryFormattableValue
        {
            public LightweightBinaryFormattableValue (
                IECLightweightContainer container, LightweightProperty property, int arrayIndex)
            : base (container, property, arrayIndex) { }

            /// <summary>
            /// The layout is 12 doubles, 96 bytes, little-endian as BinaryWriter always writes:
            /// RowX, RowY, RowZ, then Translation, each as X, Y, Z. The setter reads them in
            /// exactly this order, so both sides must change together.
            /// </summary>
            public byte[] ByteArrayValue
            {
                get
                {
                    DTransform3d dTransform3d = (DTransform3d)NativeValue;
                    System.IO.MemoryStream memoryStream = new System.IO.MemoryStream ();
                    System.IO.BinaryWriter binaryWriter = new System.IO.BinaryWriter (memoryStream);
                    binaryWriter.Write (dTransform3d.RowX.X);
                    binaryWriter.Write (dTransform3d.RowX.Y);
                    binaryWriter.Write (dTransform3d.RowX.Z);
                    binaryWriter.Write (dTransform3d.RowY.X);
                    binaryWriter.Write (dTransform3d.RowY.Y);
                    binaryWriter.Write (dTransform3d.RowY.Z);
                    binaryWriter.Write (dTransform3d.RowZ.X);
                    binaryWriter.Write (dTransform3d.RowZ.Y);
                    binaryWriter.Write (dTransform3d.RowZ.Z);
                    binaryWriter.Write (dTransform3d.Translation.X);
                    binaryWriter.Write (dTransform3d.Translation.Y);
                    binaryWriter.Write (dTransform3d.Translation.Z);
                    // Flushed so every written double is in the stream before ToArray copies it
                    // out.
                    binaryWriter.Flush ();
                    return memoryStream.ToArray ();
                }

                set
                {

                    // A null array throws here. An array shorter than 96 bytes makes ReadDouble
                    // throw EndOfStreamException, and bytes past the 96th are ignored.
                    System.IO.MemoryStream memoryStream = new System.IO.MemoryStream (value);
                    System.IO.BinaryReader binaryReader = new System.IO.BinaryReader (memoryStream);
                    DTransform3d dTransform3d = new DTransform3d ();

                    DVector3d dVector3d = new DVector3d ();
                    dVector3d.X = binaryReader.ReadDouble ();
                    dVector3d.Y = binaryReader.ReadDouble ();
                    dVector3d.Z = binaryReader.ReadDouble ();
                    // Rows 0 to 2 are filled in the order the getter wrote RowX, RowY, RowZ.
                    dTransform3d.SetRow (0, dVector3d);

                    dVector3d.X = binaryReader.ReadDouble ();
                    dVector3d.Y = binaryReader.ReadDouble ();
                    dVector3d.Z = binaryReader.ReadDouble ();
                    dTransform3d.SetRow (1, dVector3d);

                    dVector3d.X = binaryReader.ReadDouble ();
                    dVector3d.Y = binaryReader.ReadDouble ();
                    dVector3d.Z = binaryReader.ReadDouble ();
                    dTransform3d.SetRow (2, dVector3d);

                    // The last three doubles are the translation, written after the rows.
                    DPoint3d dPoint3d = new DPoint3d ();
                    dPoint3d.X = binaryReader.ReadDouble ();
                    dPoint3d.Y = binaryReader.ReadDouble ();
                    dPoint3d.Z = binaryReader.ReadDouble ();
                    dTransform3d.Translation = dPoint3d;

                    NativeValue = dTransform3d;
                }
            }

        }
        #endregion
    }
}
