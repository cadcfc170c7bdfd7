/*
 * Builds the Bentley_Civil_Entries 4.0 schema on first use, with two struct classes: one named
 * after OptionEntryHandle (IsFrozen, IntValue) and one named after Ratio (RatioType, Numerator,
 * Denominator, DecimalRatio). Each property is tagged with a unique integer from 1 to 6. The typed
 * get and set delegates are shared by all properties of their type and switch on that integer to
 * reach the right field. They read the field from the enclosing struct property's native value, or
 * else from the instance data. The first read of Schema also registers a locator that returns this
 * schema for requests matching its name and version.
 */
using System;
using System.ComponentModel;

using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Standards;
using static Bentley.ECObjects.ECObjectsException;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// This class defines the schema that will be used to support the Entry class within the Civil.NET
    /// environment.
    /// </summary>
    public sealed class EntrySchema
        {
        /// <summary>
        /// EntrySchema schema.
        /// </summary>
        public static IECSchema Schema
            {
            get
                {
                // Only the first read builds the schema and registers the locator; afterwards
                // s_schema is non-null, so the locator is added once and later reads return the
                // cached schema.
                if (s_schema == null)
                    {
                    s_schema = InitializeSchema();
                    // s_schema is assigned before the locator is registered, so the locator's own
                    // null check already passes for any lookup that follows.
                    ECObjects.ECObjects.AddSchemaLocater(Locator);
                    }

                return s_schema;
                }
            }

        /// <summary>
        /// Locator handed to the ECObjects search, answering only for the cached entry schema.
        /// </summary>
        private class EntrySchemaLocator : IECSchemaLocater
            {
            public int GetPriority(object context)
                {
                // The same priority is returned whatever the context.
                return 9999;
                }

            public IECSchema LocateSchema(string schemaName, int versionMajor, int versionMinor, SchemaMatchType matchType, IECSchema parentSchema, object context)
                {
                // Name, major and minor version must all match exactly; matchType, parentSchema
                // and context are ignored. For example, a request for Bentley_Civil_Entries 4.0
                // returns the schema, while 4.1 returns null.
                if (null != EntrySchema.s_schema && schemaName == EntrySchema.s_schema.Name && EntrySchema.s_schema.VersionMajor == versionMajor && EntrySchema.s_schema.VersionMinor == versionMinor)
                    {
                    return EntrySchema.Schema;
                    }
                return null;
                }
            }

        /// <summary>
        /// Each read creates a new locator; it holds no state of its own, so separate instances
        /// behave the same.
        /// </summary>
        private static IECSchemaLocater Locator
            {
            get
                {
                return new EntrySchemaLocator();
                }
            }

        /// <summary>
        /// The private constructor prevents instances; every member is static.
        /// </summary>
        private EntrySchema()
            {
            }

        private static IECSchema InitializeSchema()
            {
            IECSchema entrySchema = new ECSchema("Bentley_Civil_Entries", 4, 0, "bcent");

            new ItemsSchemaIdentifier(false).ApplyTo(entrySchema);

            // All three lightweight types share the same IsNull and IsReadOnly delegates, so
            // nullness and read-only state of every member are decided by the enclosing struct.
            LightweightBooleanType booleanType = new LightweightBooleanType(GetBool, SetBool)
                        { IsNullDelegate = IsNull, IsReadOnlyDelegate = IsReadOnly};

            // This Int32 type serves IntValue and the three integer Ratio fields; GetInt and
            // SetInt tell them apart by property data.
            LightweightInt32Type longType = new LightweightInt32Type(GetInt, SetInt)
                        { IsNullDelegate = IsNull, IsReadOnlyDelegate = IsReadOnly };

            LightweightDoubleType doubleType = new LightweightDoubleType(GetDouble, SetDouble)
                        { IsNullDelegate = IsNull, IsReadOnlyDelegate = IsReadOnly };

            IECClass entryOptionStruct = new LightweightClass(typeof(OptionEntryHandle).Name, true); 
            // The third argument becomes the propertyData passed to the delegates. The numbers
            // must stay unique across both structs because the delegates are shared: 1 selects
            // IsFrozen in GetBool and SetBool.
            IECProperty optionPropertyInt32 = new LightweightProperty("IsFrozen", booleanType, 1);
            entryOptionStruct.Add(optionPropertyInt32);
            optionPropertyInt32 = new LightweightProperty("IntValue", longType, 2);
            entryOptionStruct.Add(optionPropertyInt32);
            new CustomStructSerializer("cifOptionStruct").ApplyTo(entryOptionStruct);
            entrySchema.AddClass(entryOptionStruct);

            // The Ratio struct continues the numbering with 3 to 6, so it never collides with the
            // option struct's 1 and 2.
            IECClass ratioStruct = new LightweightClass(typeof(Ratio).Name, true);
            IECProperty ratioProperty = new LightweightProperty("RatioType", longType, 3);
            ratioStruct.Add(ratioProperty);
            ratioProperty = new LightweightProperty("Numerator", longType, 4);
            ratioStruct.Add(ratioProperty);
            ratioProperty = new LightweightProperty("Denominator", longType, 5);
            ratioStruct.Add(ratioProperty);
            // DecimalRatio uses the double type, so it is served by GetDouble and SetDouble with
            // property data 6 rather than by the Int32 delegates.
            ratioProperty = new LightweightProperty("DecimalRatio", doubleType, 6);
            ratioStruct.Add(ratioProperty);
            new CustomStructSerializer("cifRatioStruct").ApplyTo(ratioStruct);
            entrySchema.AddClass(ratioStruct);

            return entrySchema;
            }

        //Wrapper around the boolean delegate to determine if a variable is null
        private static LWIsNullReturnValue IsNull(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            // A struct member's value has the struct's property value as its container. When that
            // parent's type implements IHandleStructMemberDelegates, the parent's property data
            // and array index are handed on, so the struct type decides for all its members.
            if (propVal.Container != null)
                {
                IECPropertyValue parentPropertyValue = propVal.Container as IECPropertyValue;
                if (parentPropertyValue != null)
                    {
                    IHandleStructMemberDelegates structIsNullDelegateHandler = parentPropertyValue.Type as IHandleStructMemberDelegates;
                    if (structIsNullDelegateHandler != null)
                        {
                        LightweightProperty lightweightProperty = parentPropertyValue.Property as LightweightProperty;
                        return structIsNullDelegateHandler.HandleIsNull(instanceData, lightweightProperty.PropertyData, parentPropertyValue.ArrayIndex, parentPropertyValue);
                        }
                    }
                }
            
            // With no such handler every member is reported as not null.
            return LWIsNullReturnValue.LWIsNullReturnValue_NotNull;
            }

        //Wrapper around the boolean delegate to determine if a variable is read only
        private static bool IsReadOnly(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            if (propVal.Container != null)
                {
                IECPropertyValue parentPropertyValue = propVal.Container as IECPropertyValue;
                if (parentPropertyValue != null)
                    {
                    IHandleStructMemberDelegates structIsReadOnlyDelegateHandler = parentPropertyValue.Type as IHandleStructMemberDelegates;
                    if (structIsReadOnlyDelegateHandler != null)
                        {
                        LightweightProperty lightweightProperty = parentPropertyValue.Property as LightweightProperty;
                        // Read-only state is delegated in the same way as IsNull; without a
                        // handler the member stays writable.
                        return structIsReadOnlyDelegateHandler.HandleIsReadOnly(instanceData, lightweightProperty.PropertyData, parentPropertyValue.ArrayIndex, parentPropertyValue);
                        }
                    }
                }
            
            return false;
            }

        /// <summary>
        /// The parent's native value takes precedence; the instance data itself is the fallback,
        /// and null results when neither is an OptionEntryHandle.
        /// </summary>
        private static OptionEntryHandle ExtractEntry(object instanceData, IECPropertyValue parentPropertyValue)
            {
            if (parentPropertyValue != null)
                {
                OptionEntryHandle entry = parentPropertyValue.NativeValue as OptionEntryHandle;
                if (entry != null)
                    return entry;
                }

            return instanceData as OptionEntryHandle;
            }

        /// <summary>
        /// The Ratio is taken from the parent's native value first, then from an IRatioProvider
        /// instance; setters change the returned Ratio and must pass it to AssignRatio to store it.
        /// </summary>
        private static Ratio ExtractRatio(object instanceData, IECPropertyValue parentPropertyValue)
            {
            if (parentPropertyValue != null && parentPropertyValue.NativeValue is Ratio)
                {
                return (Ratio)parentPropertyValue.NativeValue;
                }

            IRatioProvider provider = instanceData as IRatioProvider;
            if (provider != null)
                {
                return provider.Ratio;
                }

            // With no source, getters read the fields of Ratio.Empty.
            return Ratio.Empty;
            }

        /// <summary>
        /// Both targets are written when both apply: the parent's native value if it already holds
        /// a Ratio, and the provider if the instance data is one.
        /// </summary>
        private static void AssignRatio(object instanceData, IECPropertyValue parentPropertyValue, Ratio value)
            {
            if (parentPropertyValue != null && parentPropertyValue.NativeValue is Ratio)
                {
                parentPropertyValue.NativeValue = value;
                }

            IRatioProvider provider = instanceData as IRatioProvider;
            if (provider != null)
                {
                provider.Ratio = value;
                }
            }

        //Wrapper for boolean
        private static bool GetBool(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propertyValue)
            {
            IECPropertyValue parentPropertyValue = propertyValue.Container as IECPropertyValue;

            // IsFrozen
            if (1 == (int)propertyData)
                {
                // Any boolean property data other than 1, or no entry found, yields false.
                OptionEntryHandle entry = ExtractEntry(instanceData, parentPropertyValue);
                if (entry != null)
                    return entry.IsFrozen;
                }

            return false;
            }

        private static void SetBool(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propertyValue, bool value)
            {
            IECPropertyValue parentPropertyValue = propertyValue.Container as IECPropertyValue;

            // IsFrozen
            if (1 == (int)propertyData)
                {
                OptionEntryHandle entry = ExtractEntry(instanceData, parentPropertyValue);
                // Without an entry the write is dropped silently.
                if (entry != null)
                    entry.IsFrozen = value;
                }
            }

        //Wrapper for long
        private static int GetInt(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propertyValue)
            {
            IECPropertyValue parentPropertyValue = propertyValue.Container as IECPropertyValue;

            // Example: propertyData 3 returns the extracted Ratio's RatioType cast to int; 4 and 5
            // return Numerator and Denominator.
            switch ((int)propertyData)
                {
                case 2: // IntValue
                    {
                    OptionEntryHandle entry = ExtractEntry(instanceData, parentPropertyValue);
                    if (entry != null)
                        return entry.IntValue;
                    }
                    // Reaching here means no entry was found, so the method falls through and
                    // returns 0.
                    break;

                case 3: // RatioType
                    {
                    Ratio ratio = ExtractRatio(instanceData, parentPropertyValue);
                    return (int)ratio.RatioType;
                    }

                case 4: // Numerator
                    {
                    Ratio ratio = ExtractRatio(instanceData, parentPropertyValue);
                    return ratio.Numerator;
                    }

                case 5: // Denominator
                    {
                    Ratio ratio = ExtractRatio(instanceData, parentPropertyValue);
                    return ratio.Denominator;
                    }
                }

            return 0;
            }

        private static void SetInt(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propertyValue, int value)
            {
            IECPropertyValue parentPropertyValue = propertyValue.Container as IECPropertyValue;

            // Only 2, 4 and 5 are handled; any other value, including RatioType's 3, leaves the
            // data unchanged.
            switch ((int)propertyData)
                {
                case 2: // IntValue
                    {
                    OptionEntryHandle entry = ExtractEntry (instanceData, parentPropertyValue);
                    if (entry != null)
                        entry.IntValue = value;
                    }
                    break;

                case 4: // Numerator
                    {
                    Ratio ratio = ExtractRatio(instanceData, parentPropertyValue);
                    // The change is made on the extracted Ratio and takes effect only through the
                    // AssignRatio call that follows.
                    ratio.Numerator = value;
                    AssignRatio(instanceData, parentPropertyValue, ratio);
                    }
                    break;

                case 5: // Denominator
                    {
                    Ratio ratio = ExtractRatio(instanceData, parentPropertyValue);
                    ratio.Denominator = value;
                    AssignRatio(instanceData, parentPropertyValue, ratio);
                    }
                    break;
                }
            }

        //Wrapper for double
        private static double GetDouble(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propertyValue)
            {
            IECPropertyValue parentPropertyValue = propertyValue.Container as IECPropertyValue;

            // Only DecimalRatio (6) is a double property; any other data returns 0.0.
            switch ((int)propertyData)
                {
                case 6: // DecimalRatio
                    {
                    Ratio ratio = ExtractRatio(instanceData, parentPropertyValue);
                    return ratio.DecimalRatio;
                    }
                }

            return 0.0;
            }

        private static void SetDouble(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propertyValue, double value)
            {
            IECPropertyValue parentPropertyValue = propertyValue.Container as IECPropertyValue;

            switch ((int)propertyData)
                {
                case 6: // DecimalRatio
                    {
                    Ratio ratio = ExtractRatio(instanceData, parentPropertyValue);
                    ratio.DecimalRatio = value;
                    // The updated Ratio is stored back to the parent's native value and/or the
                    // provider, as for the integer fields.
                    AssignRatio(instanceData, parentPropertyValue, ratio);
                    }
                    break;
                }
            }

        // there's only one schema we need.
        private static IECSchema s_schema;
        }
    }
