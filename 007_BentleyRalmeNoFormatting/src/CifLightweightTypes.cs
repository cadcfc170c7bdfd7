using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Lightweight type implementation for Doubles
    /// </summary>
    public class CifLightweightDoubleType : LightweightDoubleType
        {
        /// <summary>
        /// Constructs a new instance
        /// </summary>
        /// <param name="valueDelegate">ValueDelegate which will be used to get the value from the native instance handle</param>
        /// <param name="setDelegate">SetDelegate which will be used to set the value on the native instance handle</param>
        public CifLightweightDoubleType(ValueDelegate valueDelegate, SetDelegate setDelegate)
            : base(valueDelegate, setDelegate)
            {
            }

        /// <summary>
        /// Constructs a new instance
        /// </summary>
        /// <param name="valueDelegate">ValueDelegate which will be used to get the value from the native instance handle</param>
        /// <param name="setDelegate">SetDelegate which will be used to set the value on the native instance handle</param>
        /// <param name="tryValueDelegate">TryValueDelegate which will be used to get the value from the native instance handle without throwing an exception</param>
        public CifLightweightDoubleType(ValueDelegate valueDelegate, SetDelegate setDelegate, TryValueDelegate tryValueDelegate)
            : base(valueDelegate, setDelegate, tryValueDelegate)
            {
            }

        /// <inheritdoc />
        public override IECPropertyValue CreateValue(IECProperty property, IECValueContainer container)
            {
            // Lightweight containers keep the delegate-backed value from the base type; any other
            // container gets an ordinary EC double value instead.
            if (container is IECLightweightContainer)
                return base.CreateValue(property, container);

            // The -1 index is passed unchanged to ECDoubleValue; the same constant is used by
            // every sibling type in this file.
            return new ECDoubleValue(property, container, -1);
            }
        }

    /// <summary>
    /// Lightweight type implementation for Booleans
    /// </summary>
    public class CifLightweightBooleanType : LightweightBooleanType
        {
        /// <summary>
        /// Constructs a new instance
        /// </summary>
        /// <param name="valueDelegate">ValueDelegate which will be used to get the value from the native instance handle</param>
        /// <param name="setDelegate">SetDelegate which will be used to set the value on the native instance handle</param>
        public CifLightweightBooleanType(ValueDelegate valueDelegate, SetDelegate setDelegate)
            : base(valueDelegate, setDelegate)
            {
            }

        /// <summary>
        /// Constructs a new instance
        /// </summary>
        /// <param name="valueDelegate">ValueDelegate which will be used to get the value from the native instance handle</param>
        /// <param name="setDelegate">SetDelegate which will be used to set the value on the native instance handle</param>
        /// <param name="tryValueDelegate">TryValueDelegate which will be used to get the value from the native instance handle without throwing an exception</param>
        public CifLightweightBooleanType(ValueDelegate valueDelegate, SetDelegate setDelegate, TryValueDelegate tryValueDelegate)
            : base(valueDelegate, setDelegate, tryValueDelegate)
            {
            }

        /// <inheritdoc />
        public override IECPropertyValue CreateValue(IECProperty property, IECValueContainer container)
            {
            // Same split as the double type: the delegates are used only when the container is
            // lightweight.
            if (container is IECLightweightContainer)
                return base.CreateValue(property, container);

            // Non-lightweight containers get a plain ECBooleanValue, so the native get and set
            // delegates are not used for them.
            return new ECBooleanValue(property, container, -1);
            }
        }

    /// <summary>
    /// Lightweight type implementation for 32-bit integers
    /// </summary>
    public class CifLightweightInt32Type : LightweightInt32Type
        {
        /// <summary>
        /// Constructs a new instance
        /// </summary>
        /// <param name="valueDelegate">ValueDelegate which will be used to get the value from the native instance handle</param>
        /// <param name="setDelegate">SetDelegate which will be used to set the value on the native instance handle</param>
        public CifLightweightInt32Type(ValueDelegate valueDelegate, SetDelegate setDelegate)
            : base(valueDelegate, setDelegate)
            {
            }

        /// <summary>
        /// Constructs a new instance
        /// </summary>
        /// <param name="valueDelegate">ValueDelegate which will be used to get the value from the native instance handle</param>
        /// <param name="setDelegate">SetDelegate which will be used to set the value on the native instance handle</param>
        /// <param name="tryValueDelegate">TryValueDelegate which will be used to get the value from the native instance handle without throwing an exception</param>
        public CifLightweightInt32Type(ValueDelegate valueDelegate, SetDelegate setDelegate, TryValueDelegate tryValueDelegate)
            : base(valueDelegate, setDelegate, tryValueDelegate)
            {
            }

        /// <inheritdoc />
        public override IECPropertyValue CreateValue(IECProperty property, IECValueContainer container)
            {
            // Only lightweight containers reach the native handle through the base implementation.
            if (container is IECLightweightContainer)
                return base.CreateValue(property, container);

            // Any other container is served by a standard ECIntegerValue built with the shared -1
            // index.
            return new ECIntegerValue(property, container, -1);
            }
        }

    /// <summary>
    /// Lightweight type implementation for 64-bit integers
    /// </summary>
    public class CifLightweightInt64Type : LightweightInt64Type
        {
        /// <summary>
        /// Constructs a new instance
        /// </summary>
        /// <param name="valueDelegate">ValueDelegate which will be used to get the value from the native instance handle</param>
        /// <param name="setDelegate">SetDelegate which will be used to set the value on the native instance handle</param>
        public CifLightweightInt64Type(ValueDelegate valueDelegate, SetDelegate setDelegate)
            : base(valueDelegate, setDelegate)
            {
            }

        /// <summary>
        /// Constructs a new instance
        /// </summary>
        /// <param name="valueDelegate">ValueDelegate which will be used to get the value from the native instance handle</param>
        /// <param name="setDelegate">SetDelegate which will be used to set the value on the native instance handle</param>
        /// <param name="tryValueDelegate">TryValueDelegate which will be used to get the value from the native instance handle without throwing an exception</param>
        public CifLightweightInt64Type(ValueDelegate valueDelegate, SetDelegate setDelegate, TryValueDelegate tryValueDelegate)
            : base(valueDelegate, setDelegate, tryValueDelegate)
            {
            }

        /// <inheritdoc />
        public override IECPropertyValue CreateValue(IECProperty property, IECValueContainer container)
            {
            // The 64-bit type follows the same rule: delegates only for lightweight containers.
            if (container is IECLightweightContainer)
                return base.CreateValue(property, container);

            // The 64-bit fallback uses ECLongValue so the value keeps its width instead of being
            // narrowed to 32 bits.
            return new ECLongValue(property, container, -1);
            }
        }

    /// <summary>
    /// Lightweight type implementation for Strings
    /// </summary>
    public class CifLightweightStringType : LightweightStringType
        {
        /// <summary>
        /// Constructs a new instance
        /// </summary>
        /// <param name="valueDelegate">ValueDelegate which will be used to get the value from the native instance handle</param>
        /// <param name="setDelegate">SetDelegate which will be used to set the value on the native instance handle</param>
        public CifLightweightStringType(ValueDelegate valueDelegate, SetDelegate setDelegate)
            : base(valueDelegate, setDelegate)
            {
            }

        /// <summary>
        /// Constructs a new instance
        /// </summary>
        /// <param name="valueDelegate">ValueDelegate which will be used to get the value from the native instance handle</param>
        /// <param name="setDelegate">SetDelegate which will be used to set the value on the native instance handle</param>
        /// <param name="tryValueDelegate">TryValueDelegate which will be used to get the value from the native instance handle without throwing an exception</param>
        public CifLightweightStringType(ValueDelegate valueDelegate, SetDelegate setDelegate, TryValueDelegate tryValueDelegate)
            : base(valueDelegate, setDelegate, tryValueDelegate)
            {
            }

        /// <inheritdoc />
        public override IECPropertyValue CreateValue(IECProperty property, IECValueContainer container)
            {
            // String values use the delegate path only when the container is lightweight.
            if (container is IECLightweightContainer)
                return base.CreateValue(property, container);

            // Other containers receive a standard ECStringValue with the same -1 index as the
            // other types.
            return new ECStringValue(property, container, -1);
            }
        }

    /// <summary>
    /// Lightweight type implementation for DateTimes
    /// </summary>
    public class CifLightweightDateTimeType : LightweightDateTimeType
        {
        /// <summary>
        /// Constructs a new instance
        /// </summary>
        /// <param name="valueDelegate">ValueDelegate which will be used to get the value from the native instance handle</param>
        /// <param name="setDelegate">SetDelegate which will be used to set the value on the native instance handle</param>
        public CifLightweightDateTimeType(ValueDelegate valueDelegate, SetDelegate setDelegate)
            : base(valueDelegate, setDelegate)
            {
            }

        /// <summary>
        /// Constructs a new instance
        /// </summary>
        /// <param name="valueDelegate">ValueDelegate which will be used to get the value from the native instance handle</param>
        /// <param name="setDelegate">SetDelegate which will be used to set the value on the native instance handle</param>
        /// <param name="tryValueDelegate">TryValueDelegate which will be used to get the value from the native instance handle without throwing an exception</param>
        public CifLightweightDateTimeType(ValueDelegate valueDelegate, SetDelegate setDelegate, TryValueDelegate tryValueDelegate)
            : base(valueDelegate, setDelegate, tryValueDelegate)
            {
            }

        /// <inheritdoc />
        public override IECPropertyValue CreateValue(IECProperty property, IECValueContainer container)
            {
            // Date values use the delegate path only when the container is lightweight.
            if (container is IECLightweightContainer)
                return base.CreateValue(property, container);

            // Other containers receive a standard ECDateTimeValue, as with the other types.
            return new ECDateTimeValue(property, container, -1);
            }
        }
    }
