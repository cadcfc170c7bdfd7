/*
 * Converts volume property values for display, passing a fixed format GUID and no NaN handling to
 * the base converter, and exposes the matching VolumeEN extended type for properties.
 */
using System;

using Bentley.ECObjects.Instance;
using static Bentley.ECObjects.UI.ECPropertyPane;

namespace Bentley.RalmeNo.Formatting
{
    public class ECVolumeTypeConverter : BaseTypeConverter
    {
        public const string FormatGuid = "{C7E39D06-4EC9-4212-AA66-31BC7FD364FB}";

        public static IECInstance ExtendedType
        {
            get { return ECHelper.GetExtendedTypeForPropertyExtendedType(PropertyExtendedType.VolumeEN); }
        }

        public ECVolumeTypeConverter() : base(new Guid(ECVolumeTypeConverter.FormatGuid), NaNProcessing.None)
        {
        }
    }
}
