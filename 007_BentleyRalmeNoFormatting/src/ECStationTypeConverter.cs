using Bentley.RalmeNo.LinearGeometry;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using System;
using System.ComponentModel;
using System.Linq;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// TypeConverter class to be used as Extended Type converter for displaying stationing with ECObject properties.
    /// </summary>
    public class ECStationTypeConverter : BaseTypeConverter
        {
        private static IECInstance s_ExtendedType;

        /// <summary>
        /// The unique Format GUID for the format.
        /// </summary>
        public const string FormatGuid = "{8DF6E6DF-7CFF-4c3a-B34C-EB36DA62B4A1}";

        /// <summary>
        /// Default constructor
        /// </summary>
        public ECStationTypeConverter () : base (new Guid (FormatGuid), NaNProcessing.None)
            {
            }

        /// <summary>
        /// A contstructor that takes a stationing object
        /// </summary>
        /// <param name="stationing"></param>
        public ECStationTypeConverter (Stationing stationing) : this ()
            {
            // A stationing object with no entries is stored as null, the same as having no
            // stationing.
            FlagsCore = stationing;
            if (null != stationing && stationing.Count <= 0)
                {
                FlagsCore = null;
                }
            }

        #region Properties

        public Stationing Stationing
            {
            get
                {
                // Returns null when FlagsCore holds something other than Stationing.
                return FlagsCore as Stationing;
                }

            set
                {
                // The setter does not apply the empty-to-null rule that the constructor uses.
                FlagsCore = value;
                }
            }

        #endregion

        /// <summary>
        /// Gets an appropriate IECInstance to use as ExtendedType in ECProperty editors for presentation of ECProperty of this type
        /// </summary>
        public static IECInstance ExtendedType
            {
            get
                {
                if (null == s_ExtendedType)
                    {
                    s_ExtendedType = ECPropertyPane.CreateExtendedType ("Stationing");
                    // The converter is found by name with false as the second argument. If none is
                    // found, the extended type stays cached without a converter and the lookup is
                    // never retried.
                    var typeConverter = ECObjects.ECObjects.ExtendedTypeHelper.LocateTypeConverter ("Stationing", false);
                    if (null != typeConverter)
                        {
                        ECPropertyPane.SetExtendedTypeTypeConverter (s_ExtendedType, typeConverter);
                        }
                    }

                return s_ExtendedType;
                }
            }
        }
    }
