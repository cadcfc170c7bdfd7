// The host's COM interop declaration Bentley.Interop.MicroStationDGN.SmartSolidElement, as 035_BoxCulvertBuilder declares it (its copy
// leaves 035's build; the Bentley stand-in compiles it once, without the TypeIdentifier marker of an embedded copy; internal, as its base Element, and seen by the parts that
// declare or use it; implemented by Bentley.Host.Com.SmartSolidElementObject).
namespace Bentley.Interop.MicroStationDGN
{
    /// <summary>
    /// Because of these base interfaces, a slab or a union/subtract result can be passed wherever
    /// an Element is expected, such as AddElement or RemoveElement.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImport]
    [global::System.Runtime.InteropServices.Guid("0294B684-EFC5-4c2d-89AA-C8D06031C982")]
    internal interface SmartSolidElement : Element, PointElement, ComplexElement, DroppableElement
    {
        /// <summary>
        /// Transform3d is passed by reference but marked In, so the caller's copy is not written
        /// back.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Transform([global::System.Runtime.InteropServices.In] ref global::Bentley.Interop.MicroStationDGN.Transform3d Transform3d);

        /// <summary>
        /// The pivot is the fixed point of the rotation. The three angles apply about the X, Y and
        /// Z axes through it.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Rotate([global::System.Runtime.InteropServices.In] ref global::Bentley.Interop.MicroStationDGN.Point3d Pivot, [global::System.Runtime.InteropServices.In] double AboutX, [global::System.Runtime.InteropServices.In] double AboutY, [global::System.Runtime.InteropServices.In] double AboutZ);
    }
}
