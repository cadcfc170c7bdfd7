// LinearElement's extension by lengths in the form the geometry model calls it (LinearElement.ExtendElement with
// the start and end lengths by reference): the native engine's work, reached through NativeElementExtension and
// declared without a body as the part's other natives.
using System;
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry
{
    public abstract partial class LinearElement
    {
        /// <summary>The element extended at its start and at its end by the lengths (passed by reference, as the engine takes them).</summary>
        public static unsafe LinearElement ExtendElement(LinearElement element, ref double startExtend, ref double endExtend)
        {
            if (element == null)
                throw new ArgumentNullException("element");
            LinearElement extended = element.Managed(NativeElementExtension.ExtendByLengths(element.GetNativeElement(), ref startExtend, ref endExtend));
            GC.KeepAlive(element);
            return extended;
        }
    }

    internal static class NativeElementExtension
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* ExtendByLengths(IBcLinearEl* element, ref double startExtend, ref double endExtend);
    }
}
