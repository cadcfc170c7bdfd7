/*
 * Declares the part of the MicroStation DGN COM object model that the add-in calls: value structs
 * for points and transforms, and COM interfaces for the application, solid modelling, workspace
 * configuration and models. The interfaces carry no code of their own, so every call goes through
 * COM to the host's objects. Structs cross that boundary by reference, so their memory layout must
 * match what the host expects. The Application properties lead to the other interfaces:
 * ActiveModelReference gives a ModelReference, ActiveWorkspace a Workspace, and SmartSolid a
 * SmartSolid, whose methods return SmartSolidElement objects that can be moved and then passed to
 * ModelReference.
 */
namespace Bentley.Interop.MicroStationDGN
{
    /// <summary>
    /// The TypeIdentifier scope and name make this struct equivalent to any other type declared
    /// with the same pair, so values of it can pass between assemblies that each declare it.
    /// </summary>
    [global::System.Serializable]
    [global::System.Runtime.InteropServices.StructLayout(global::System.Runtime.InteropServices.LayoutKind.Sequential, Pack = 8)]
    [global::System.Runtime.InteropServices.Guid("A69B662F-CF05-4D8A-A50A-D46064C52ED6")]
    [global::System.Runtime.InteropServices.TypeIdentifier("cf9f97bf-39f2-4b8e-835c-8be9e99daf5b", "Bentley.Interop.MicroStationDGN.Transform3d")]
    public struct Transform3d
    {
        /// <summary>
        /// Sequential layout fixes the memory order as RowX then TranslationX, RowY then
        /// TranslationY, RowZ then TranslationZ, so reordering fields would change what the host
        /// reads in each slot. All twelve members are doubles, so Pack = 8 adds no padding: 3 × (24
        /// + 8) = 96 bytes.
        /// </summary>
        public Point3d RowX;
        public double TranslationX;
        public Point3d RowY;
        public double TranslationY;
        public Point3d RowZ;
        public double TranslationZ;
    }

    [global::System.Serializable]
    [global::System.Runtime.InteropServices.StructLayout(global::System.Runtime.InteropServices.LayoutKind.Sequential, Pack = 8)]
    [global::System.Runtime.InteropServices.Guid("7B10D1D8-7A13-4AB2-8119-DFB0606C0C56")]
    [global::System.Runtime.InteropServices.TypeIdentifier("cf9f97bf-39f2-4b8e-835c-8be9e99daf5b", "Bentley.Interop.MicroStationDGN.Point3d")]
    public struct Point3d
    {
        /// <summary>
        /// Three doubles with no padding, 24 bytes in all, read by the host in the order X, Y, Z.
        /// </summary>
        public double X;
        public double Y;
        public double Z;
    }

    /// <summary>
    /// With ComImport and this Guid, the runtime treats a host object cast to this interface as the
    /// COM interface with that IID, and the declaration order of members decides which native slot
    /// each call reaches, so members must not be reordered or inserted.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImport]
    [global::System.Runtime.InteropServices.Guid("DD0B3F5A-E246-4944-A3F8-EB55FE7C8CAC")]
    [global::System.Runtime.InteropServices.TypeIdentifier]
    public interface Application
    {
        /// <summary>
        /// The Point3d argument crosses as a pointer because it is declared ref, while the
        /// Transform3d result comes back by value.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        global::Bentley.Interop.MicroStationDGN.Transform3d Transform3dFromPoint3d([global::System.Runtime.InteropServices.In] ref global::Bentley.Interop.MicroStationDGN.Point3d Translation);

        /// <summary>
        /// Marshaled as an interface pointer, so the caller gets a wrapper around the host's object
        /// and each read of the property calls into the host.
        /// </summary>
        global::Bentley.Interop.MicroStationDGN.ModelReference ActiveModelReference
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }

        global::Bentley.Interop.MicroStationDGN.Workspace ActiveWorkspace
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }

        global::Bentley.Interop.MicroStationDGN.SmartSolid SmartSolid
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
    }

    [global::System.Runtime.InteropServices.ComImport]
    [global::System.Runtime.InteropServices.Guid("729F5596-AF9D-4774-A06E-05116295496A")]
    [global::System.Runtime.InteropServices.TypeIdentifier]
    public interface SmartSolid
    {
        /// <summary>
        /// Template crosses as an interface pointer alongside the three sizes, and the new solid
        /// comes back as a SmartSolidElement.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
        global::Bentley.Interop.MicroStationDGN.SmartSolidElement CreateSlab([global::System.Runtime.InteropServices.In] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] global::Bentley.Interop.MicroStationDGN.Element Template, [global::System.Runtime.InteropServices.In] double width, [global::System.Runtime.InteropServices.In] double length, [global::System.Runtime.InteropServices.In] double height);

        /// <summary>
        /// Argument order matters here, since body2 is taken away from body1, whereas SolidUnion
        /// below has no such asymmetry in its two inputs.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
        global::Bentley.Interop.MicroStationDGN.SmartSolidElement SolidSubtract([global::System.Runtime.InteropServices.In] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] global::Bentley.Interop.MicroStationDGN.SmartSolidElement body1, [global::System.Runtime.InteropServices.In] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] global::Bentley.Interop.MicroStationDGN.SmartSolidElement body2);

        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
        global::Bentley.Interop.MicroStationDGN.SmartSolidElement SolidUnion([global::System.Runtime.InteropServices.In] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] global::Bentley.Interop.MicroStationDGN.SmartSolidElement body1, [global::System.Runtime.InteropServices.In] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] global::Bentley.Interop.MicroStationDGN.SmartSolidElement body2);
    }

    [global::System.Runtime.InteropServices.ComImport]
    [global::System.Runtime.InteropServices.Guid("0294B684-EFC5-4c2d-89AA-C8D06031C982")]
    [global::System.Runtime.InteropServices.TypeIdentifier]
    public interface SmartSolidElement : Element, PointElement, ComplexElement, DroppableElement
    {
        /// <summary>
        /// Receives the 96-byte Transform3d by reference and returns nothing, so any effect shows
        /// on this element itself.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Transform([global::System.Runtime.InteropServices.In] ref global::Bentley.Interop.MicroStationDGN.Transform3d Transform3d);

        /// <summary>
        /// Pivot is the point the rotation is taken about, with one angle each for the X, Y and Z
        /// axes.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Rotate([global::System.Runtime.InteropServices.In] ref global::Bentley.Interop.MicroStationDGN.Point3d Pivot, [global::System.Runtime.InteropServices.In] double AboutX, [global::System.Runtime.InteropServices.In] double AboutY, [global::System.Runtime.InteropServices.In] double AboutZ);
    }

    [global::System.Runtime.InteropServices.ComImport]
    [global::System.Runtime.InteropServices.Guid("3BF7472B-08F9-49D9-B333-2B5FB19D9697")]
    [global::System.Runtime.InteropServices.TypeIdentifier]
    public interface Workspace
    {
        /// <summary>
        /// The name is marshaled as a BSTR, so the .NET string is converted to a COM string for the
        /// call, and a null reference crosses as a null BSTR.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool IsConfigurationVariableDefined([global::System.Runtime.InteropServices.In] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string ConfigurationVariableName);

        /// <summary>
        /// Expand is marked Optional so callers may leave it out, and the returned BSTR is
        /// converted back to a .NET string.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
        string ConfigurationVariableValue([global::System.Runtime.InteropServices.In] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string ConfigurationVariableName, [global::System.Runtime.InteropServices.In][global::System.Runtime.InteropServices.Optional] bool Expand);
    }

    [global::System.Runtime.InteropServices.ComImport]
    [global::System.Runtime.InteropServices.Guid("D0529229-7C2D-48E0-B87C-6DFA583F47D4")]
    [global::System.Runtime.InteropServices.TypeIdentifier]
    public interface ModelReference
    {
        /// <summary>
        /// Each read asks the host whether this model is three-dimensional.
        /// </summary>
        bool Is3D
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Takes an Element, and because SmartSolidElement derives from Element, solids returned by
        /// SmartSolid can be passed here and to AddElement directly.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void RemoveElement([global::System.Runtime.InteropServices.In] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] global::Bentley.Interop.MicroStationDGN.Element Element);

        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void AddElement([global::System.Runtime.InteropServices.In] [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] global::Bentley.Interop.MicroStationDGN.Element Element);

        /// <summary>
        /// The element ID is a 64-bit long passed by reference, so the host receives a pointer to
        /// the caller's value.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
        global::Bentley.Interop.MicroStationDGN.Element GetElementByID([global::System.Runtime.InteropServices.In] ref long ElementId);
    }
}
