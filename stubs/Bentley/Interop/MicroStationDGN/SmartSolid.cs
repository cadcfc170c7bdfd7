// The host's COM interop declaration Bentley.Interop.MicroStationDGN.SmartSolid, as 035_BoxCulvertBuilder declares it (its copy
// leaves 035's build; the Bentley stand-in compiles it once, without the TypeIdentifier marker of an embedded copy; internal, as the solids it makes, and seen by the parts
// that declare or use it; implemented by Bentley.Host.Com.SmartSolidObject).
namespace Bentley.Interop.MicroStationDGN
{
    [global::System.Runtime.InteropServices.ComImport]
    [global::System.Runtime.InteropServices.Guid("729F5596-AF9D-4774-A06E-05116295496A")]
    internal interface SmartSolid
    {
        /// <summary>
        /// The result is an element object. This declaration gives no sign that it is placed in a
        /// model; AddElement adds an element to a model.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
        global::Bentley.Interop.MicroStationDGN.SmartSolidElement CreateSlab([global::System.Runtime.InteropServices.In] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] global::Bentley.Interop.MicroStationDGN._Element Template, [global::System.Runtime.InteropServices.In] double width, [global::System.Runtime.InteropServices.In] double length, [global::System.Runtime.InteropServices.In] double height);

        /// <summary>
        /// Order matters: body2 is taken away from body1, so swapping the arguments gives a
        /// different solid.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
        global::Bentley.Interop.MicroStationDGN.SmartSolidElement SolidSubtract([global::System.Runtime.InteropServices.In] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] global::Bentley.Interop.MicroStationDGN.SmartSolidElement body1, [global::System.Runtime.InteropServices.In] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] global::Bentley.Interop.MicroStationDGN.SmartSolidElement body2);

        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
        global::Bentley.Interop.MicroStationDGN.SmartSolidElement SolidUnion([global::System.Runtime.InteropServices.In] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] global::Bentley.Interop.MicroStationDGN.SmartSolidElement body1, [global::System.Runtime.InteropServices.In] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] global::Bentley.Interop.MicroStationDGN.SmartSolidElement body2);

        /// <summary>A cylinder of the radius and height (added by the stand-in: 056_DrainageCellBuilder calls it).</summary>
        global::Bentley.Interop.MicroStationDGN.SmartSolidElement CreateCylinder(global::Bentley.Interop.MicroStationDGN._Element Template, double Radius, double Height);
    }
}
