// Stand-in for the host's extended-type instance members (IECInstance.SetExtendedTypeTypeConverter and
// SetExtendedTypeWinFormUIEditor in Bentley.ECObjects.UI), given as extensions: they name the converter and editor on
// the extended type as ECPropertyPane's static helpers do.
using System;
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.UI
{
    public static class ExtendedTypeMembers
    {
        public static void SetExtendedTypeTypeConverter(this IECInstance extendedType, Type converterType)
        {
            ECPropertyPane.SetExtendedTypeTypeConverter(extendedType, converterType);
        }

        public static void SetExtendedTypeWinFormUIEditor(this IECInstance extendedType, Type editorType)
        {
            ECPropertyPane.SetExtendedTypeWinFormUIEditor(extendedType, editorType);
        }
    }
}
