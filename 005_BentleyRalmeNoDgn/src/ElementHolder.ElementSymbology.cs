// Members of this assembly's element wrappers that the geometry model reads and no file holds: the element a
// holder's descriptor is, and the symbology proxy that reads and writes an element's symbology. Both reach the host's
// native element descriptors, so they are declared without bodies as the other native halves (NativeHalves.cs) are.
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.RalmeNo.Graphics;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.Dgn
{
    public partial class ElementHolder
    {
        public extern Bentley.DgnPlatformNET.Elements.Element Element
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
        }
    }

    public class ElementSymbology : SymbologyProxy
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern void SetSymbology(ElementHolder element);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public override extern void ApplySymbologyFromTemplate(string templateName);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public override extern void AttachTemplate(string templatePath);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public override extern void SetSymbology(uint color, uint weight, int style, string levelName);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public override extern void SetSymbology(TransparentColor color, uint weight, int style, string levelName);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public override extern void ClearSymbology();
    }
}
