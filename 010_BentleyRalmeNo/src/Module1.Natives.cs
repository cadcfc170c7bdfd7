// The native functions of this mixed-mode assembly that its managed code calls, declared without bodies (the native
// civil engine is not in the tree). The names are kept as the code calls them; the ones the other halves need
// have plain names.
using System.Runtime.CompilerServices;
using System.Security;

internal partial class Module1
{
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.GeometryModel.SDK.AccelerationFormatter* @new(ulong p0);

    /// <summary>
    /// Takes a pointer to a native WString and returns nothing; as with the other three-letter
    /// names here, the declaration gives only its types.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void aso(global::Bentley.WString* p0);

    /// <summary>
    /// Takes an AccelerationFormatter pointer and returns the same type, the shape
    /// StationFormatSettings_Construct has for its settings type; AccelerationFormatter_Release
    /// takes this pointer type too.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.GeometryModel.SDK.AccelerationFormatter* asv(global::Bentley.Cif.GeometryModel.SDK.AccelerationFormatter* p0);

    /// <summary>
    /// An ObjectCollectionBase pointer in and nothing back: the same signature as
    /// ObjectCollectionBase_Reset and cpp_Reset.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void aur(global::Bentley.Cif.SDK.ObjectCollectionBase* p0);

    /// <summary>
    /// An ObjectCollectionBase pointer in and a bool back: the same signature as
    /// ObjectCollectionBase_MoveNext and cpp_MoveNext.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool aus(global::Bentley.Cif.SDK.ObjectCollectionBase* p0);

    /// <summary>
    /// Takes no arguments and returns a raw char pointer, not a managed string;
    /// StationingFormatter.FormatStation shows the handling such a result gets, with null mapped to
    /// an empty string before the text is copied.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe char* avg();

    /// <summary>
    /// Reads a bool from a native Alignment. GeometryHelper follows each Alignment native it calls
    /// with GC.KeepAlive on the managed alignment, so the wrapper stays reachable until the native
    /// call has returned.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool avu(global::Bentley.Cif.GeometryModel.SDK.Alignment* p0);

    /// <summary>
    /// Takes a pointer to a native Bentley.NativeHandle and returns nothing; no other declaration
    /// here takes that type.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void awc(global::Bentley.NativeHandle* p0);

    /// <summary>
    /// A Cant pointer in and nothing back; the Cant natives that follow read int or double values
    /// from the same pointer type.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void awv(global::Bentley.Cif.GeometryModel.SDK.Cant* p0);

    /// <summary>
    /// Reads an int from a native Cant.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int awy(global::Bentley.Cif.GeometryModel.SDK.Cant* p0);

    /// <summary>
    /// Reads a double from a native Cant.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double awz(global::Bentley.Cif.GeometryModel.SDK.Cant* p0);

    /// <summary>
    /// Reads a bool from a native CantStationPoint; that native type sits in the Cif namespace,
    /// apart from the managed CantStationPoint of this assembly's SDK namespace.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool axa(global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* p0);

    /// <summary>
    /// A second bool read from a native CantStationPoint, with the same signature as axa.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool axb(global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* p0);

    /// <summary>
    /// Returns the native BcCurvature.Bend enum of a CantStationPoint, a type from the linear
    /// geometry namespace.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.LinearGeometry.BcCurvature.Bend axc(global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* p0);

    /// <summary>
    /// Returns the native BcCantPoint.TransitionType enum of a CantStationPoint.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.LinearGeometry.BcCantPoint.TransitionType axd(global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* p0);

    /// <summary>
    /// First of four double reads on a native CantStationPoint (axe to axh) with identical
    /// signatures, told apart only by name.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double axe(global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* p0);

    /// <summary>
    /// Double read on a native CantStationPoint, same signature as axe.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double axf(global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* p0);

    /// <summary>
    /// Double read on a native CantStationPoint, same signature as axe.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double axg(global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* p0);

    /// <summary>
    /// Last of the four double reads on a native CantStationPoint.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double axh(global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* p0);

    /// <summary>
    /// Takes a native AnnotationGroup pointer and returns CifNamedBoundaryType from this assembly's
    /// Bentley.RalmeNo.Dgn namespace rather than a Cif type.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.Dgn.CifNamedBoundaryType ayc(global::Bentley.Cif.GeometryModel.SDK.AnnotationGroup* p0);

    /// <summary>
    /// First of five double reads on a native Cant (bal to bap) with identical signatures, so a
    /// swapped name would still compile.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bal(global::Bentley.Cif.GeometryModel.SDK.Cant* p0);

    /// <summary>
    /// Double read on a native Cant, same signature as bal.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bam(global::Bentley.Cif.GeometryModel.SDK.Cant* p0);

    /// <summary>
    /// Double read on a native Cant, same signature as bal.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double ban(global::Bentley.Cif.GeometryModel.SDK.Cant* p0);

    /// <summary>
    /// Double read on a native Cant, same signature as bal.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bao(global::Bentley.Cif.GeometryModel.SDK.Cant* p0);

    /// <summary>
    /// Last of the five double reads on a native Cant.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bap(global::Bentley.Cif.GeometryModel.SDK.Cant* p0);

    /// <summary>
    /// Reads an int from a native CantStationPoint.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int baq(global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* p0);

    /// <summary>
    /// Reads a double from a native CantStationPoint.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bar(global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* p0);

    /// <summary>
    /// First of four natives (bau to bax) that take two CantStationPoint pointers and return a
    /// double; the declaration does not say which point comes first, so call sites carry that
    /// order.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bau(global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* p0, global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* p1);

    /// <summary>
    /// Two CantStationPoint pointers in, a double back, as with bau.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bav(global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* p0, global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* p1);

    /// <summary>
    /// Two CantStationPoint pointers in, a double back, as with bau.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double baw(global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* p0, global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* p1);

    /// <summary>
    /// Last of the four two-point double natives on CantStationPoint.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bax(global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* p0, global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* p1);

    /// <summary>
    /// A single CantStationPoint in and a double back; bay, baz and bba share this signature.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bay(global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* p0);

    /// <summary>
    /// Double read on a native CantStationPoint, as with bay.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double baz(global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* p0);

    /// <summary>
    /// Double read on a native CantStationPoint, as with bay.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bba(global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* p0);

    /// <summary>
    /// Reads a double from a native Cant, with the signature of bal to bap.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bbb(global::Bentley.Cif.GeometryModel.SDK.Cant* p0);

    /// <summary>
    /// Returns the native BcCant.RotateAbout enum of a Cant.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.LinearGeometry.BcCant.RotateAbout bbc(global::Bentley.Cif.GeometryModel.SDK.Cant* p0);

    /// <summary>
    /// Takes a double and returns a double with no native object involved, the only declaration
    /// here whose sole input is a number.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bbd(double p0);

    /// <summary>
    /// Reads a bool from a native CivilCell.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool bdd(global::Bentley.Cif.GeometryModel.SDK.CivilCell* p0);

    /// <summary>
    /// First of eleven double reads on a native ConicSlope (bdo to bdy), identical in signature, so
    /// only the names keep them apart.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bdo(global::Bentley.Cif.GeometryModel.SDK.ConicSlope* p0);

    /// <summary>
    /// Double read on a native ConicSlope, as with bdo.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bdp(global::Bentley.Cif.GeometryModel.SDK.ConicSlope* p0);

    /// <summary>
    /// Double read on a native ConicSlope, as with bdo.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bdq(global::Bentley.Cif.GeometryModel.SDK.ConicSlope* p0);

    /// <summary>
    /// Double read on a native ConicSlope, as with bdo.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bdr(global::Bentley.Cif.GeometryModel.SDK.ConicSlope* p0);

    /// <summary>
    /// Double read on a native ConicSlope, as with bdo.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bds(global::Bentley.Cif.GeometryModel.SDK.ConicSlope* p0);

    /// <summary>
    /// Double read on a native ConicSlope, as with bdo.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bdt(global::Bentley.Cif.GeometryModel.SDK.ConicSlope* p0);

    /// <summary>
    /// Double read on a native ConicSlope, as with bdo.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bdu(global::Bentley.Cif.GeometryModel.SDK.ConicSlope* p0);

    /// <summary>
    /// Double read on a native ConicSlope, as with bdo.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bdv(global::Bentley.Cif.GeometryModel.SDK.ConicSlope* p0);

    /// <summary>
    /// Double read on a native ConicSlope, as with bdo.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bdw(global::Bentley.Cif.GeometryModel.SDK.ConicSlope* p0);

    /// <summary>
    /// Double read on a native ConicSlope, as with bdo.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bdx(global::Bentley.Cif.GeometryModel.SDK.ConicSlope* p0);

    /// <summary>
    /// Last of the eleven double reads on a native ConicSlope.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bdy(global::Bentley.Cif.GeometryModel.SDK.ConicSlope* p0);

    /// <summary>
    /// Reads an int from a native ConicSlope.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int bdz(global::Bentley.Cif.GeometryModel.SDK.ConicSlope* p0);

    /// <summary>
    /// First of five bool reads on a native ConicSlope (bea to bee), identical in signature.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool bea(global::Bentley.Cif.GeometryModel.SDK.ConicSlope* p0);

    /// <summary>
    /// Bool read on a native ConicSlope, as with bea.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool beb(global::Bentley.Cif.GeometryModel.SDK.ConicSlope* p0);

    /// <summary>
    /// Bool read on a native ConicSlope, as with bea.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool bec(global::Bentley.Cif.GeometryModel.SDK.ConicSlope* p0);

    /// <summary>
    /// Bool read on a native ConicSlope, as with bea.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool bed(global::Bentley.Cif.GeometryModel.SDK.ConicSlope* p0);

    /// <summary>
    /// Last of the five bool reads on a native ConicSlope.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool bee(global::Bentley.Cif.GeometryModel.SDK.ConicSlope* p0);

    /// <summary>
    /// Returns the native Corridor.CorridorSubType enum nested in the Cif Corridor type.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.GeometryModel.SDK.Corridor.CorridorSubType bhe(global::Bentley.Cif.GeometryModel.SDK.Corridor* p0);

    /// <summary>
    /// First of four double reads on a native Corridor (bhf to bhi), identical in signature.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bhf(global::Bentley.Cif.GeometryModel.SDK.Corridor* p0);

    /// <summary>
    /// Double read on a native Corridor, as with bhf.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bhg(global::Bentley.Cif.GeometryModel.SDK.Corridor* p0);

    /// <summary>
    /// Double read on a native Corridor, as with bhf.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bhh(global::Bentley.Cif.GeometryModel.SDK.Corridor* p0);

    /// <summary>
    /// Last of the four double reads on a native Corridor.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bhi(global::Bentley.Cif.GeometryModel.SDK.Corridor* p0);

    /// <summary>
    /// Reads a bool from a native CorridorSurface.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool bhu(global::Bentley.Cif.GeometryModel.SDK.CorridorSurface* p0);

    /// <summary>
    /// Reads a double from a native CorridorSurface.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bhv(global::Bentley.Cif.GeometryModel.SDK.CorridorSurface* p0);

    /// <summary>
    /// A second double read from a native CorridorSurface, same signature as bhv.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bhw(global::Bentley.Cif.GeometryModel.SDK.CorridorSurface* p0);

    /// <summary>
    /// Returns the native CorridorSurface.MaterialSubtype enum nested in the Cif CorridorSurface
    /// type.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.GeometryModel.SDK.CorridorSurface.MaterialSubtype bhz(global::Bentley.Cif.GeometryModel.SDK.CorridorSurface* p0);

    /// <summary>
    /// A second bool read from a native CorridorSurface, same signature as bhu.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool bia(global::Bentley.Cif.GeometryModel.SDK.CorridorSurface* p0);

    /// <summary>
    /// Reads a double from a native BaseCorridorElement, the same signature as
    /// cpp_BaseCorridorElement_getStartDistance and getEndDistance.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bjh(global::Bentley.Cif.GeometryModel.SDK.BaseCorridorElement* p0);

    /// <summary>
    /// A second double read from a native BaseCorridorElement, signature as bjh.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bji(global::Bentley.Cif.GeometryModel.SDK.BaseCorridorElement* p0);

    /// <summary>
    /// Reads a bool from a native FeatureDefinition.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool bjv(global::Bentley.Cif.GeometryModel.SDK.FeatureDefinition* p0);

    /// <summary>
    /// Reads a double from a native KeyStation.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bqk(global::Bentley.Cif.GeometryModel.SDK.KeyStation* p0);

    /// <summary>
    /// Takes a native Viewport pointer, the type bsm returns, and gives back a native ViewInfo
    /// pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.DgnPlatform.ViewInfo* bsj(global::Bentley.DgnPlatform.Viewport* p0);

    /// <summary>
    /// Takes no arguments and returns an untyped pointer, the type bsm takes as its first argument.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void* bsk();

    /// <summary>
    /// Takes nothing and returns nothing, so its declaration shows no data passing either way.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void bsl();

    /// <summary>
    /// Takes an untyped pointer and an int and returns a native Viewport pointer, the type bsj
    /// takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.DgnPlatform.Viewport* bsm(void* p0, int p1);

    /// <summary>
    /// Takes a pointer to OpaqueBlock46, a type in the global namespace, and returns nothing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void bso(global::OpaqueBlock46* p0);

    /// <summary>
    /// Overloaded with the next declaration: this form takes a StationingFormatter pointer and a
    /// native Alignment pointer and returns a StationingFormatter pointer; overload resolution
    /// picks between them by argument count.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.GeometryModel.SDK.StationingFormatter* bsq(global::Bentley.Cif.GeometryModel.SDK.StationingFormatter* p0, global::Bentley.Cif.GeometryModel.SDK.Alignment* p1);

    /// <summary>
    /// The one-argument bsq: a StationingFormatter pointer in and the same type back.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.GeometryModel.SDK.StationingFormatter* bsq(global::Bentley.Cif.GeometryModel.SDK.StationingFormatter* p0);

    /// <summary>
    /// First of three bool reads on a native FeaturizedConsensusItem (bth, btm, btn), the type
    /// FeaturizedModelEntity_GetFeatureName takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool bth(global::Bentley.Cif.GeometryModel.SDK.FeaturizedConsensusItem* p0);

    /// <summary>
    /// Bool read on a native FeaturizedConsensusItem, as with bth.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool btm(global::Bentley.Cif.GeometryModel.SDK.FeaturizedConsensusItem* p0);

    /// <summary>
    /// Last of the three bool reads on a native FeaturizedConsensusItem.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool btn(global::Bentley.Cif.GeometryModel.SDK.FeaturizedConsensusItem* p0);

    /// <summary>
    /// Takes a native ElementHandle pointer, the type btv returns, and returns an untyped pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void* btt(global::Bentley.DgnPlatform.ElementHandle* p0);

    /// <summary>
    /// Same signature as btt: an ElementHandle pointer in, an untyped pointer back.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void* btu(global::Bentley.DgnPlatform.ElementHandle* p0);

    /// <summary>
    /// Takes a native ConsensusItem pointer, the type NamedModelEntity_GetName takes, and returns a
    /// native ElementHandle pointer, the type btt and btu take.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.DgnPlatform.ElementHandle* btv(global::Bentley.Cif.SDK.ConsensusItem* p0);

    /// <summary>
    /// Reads a double from a native ParametricConstraint.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bty(global::Bentley.Cif.GeometryModel.SDK.ParametricConstraint* p0);

    /// <summary>
    /// A second double read from a native ParametricConstraint, as with bty.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double btz(global::Bentley.Cif.GeometryModel.SDK.ParametricConstraint* p0);

    /// <summary>
    /// Reads an int from a native ParametricConstraint, returned raw rather than as an enum.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int bub(global::Bentley.Cif.GeometryModel.SDK.ParametricConstraint* p0);

    /// <summary>
    /// Reads a bool from a native ParametricConstraint.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool buc(global::Bentley.Cif.GeometryModel.SDK.ParametricConstraint* p0);

    /// <summary>
    /// First of three double reads on a native PointControl (bui, buj, buk), identical in
    /// signature.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bui(global::Bentley.Cif.GeometryModel.SDK.PointControl* p0);

    /// <summary>
    /// Double read on a native PointControl, as with bui.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double buj(global::Bentley.Cif.GeometryModel.SDK.PointControl* p0);

    /// <summary>
    /// Last of the three double reads on a native PointControl that start with bui.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double buk(global::Bentley.Cif.GeometryModel.SDK.PointControl* p0);

    /// <summary>
    /// Reads an int from a native PointControl, returned raw rather than as an enum.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int bul(global::Bentley.Cif.GeometryModel.SDK.PointControl* p0);

    /// <summary>
    /// First of four more double reads on a native PointControl (bus to buv), identical in
    /// signature.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bus(global::Bentley.Cif.GeometryModel.SDK.PointControl* p0);

    /// <summary>
    /// Double read on a native PointControl, as with bus.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double but(global::Bentley.Cif.GeometryModel.SDK.PointControl* p0);

    /// <summary>
    /// Double read on a native PointControl, as with bus.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double buu(global::Bentley.Cif.GeometryModel.SDK.PointControl* p0);

    /// <summary>
    /// Last of the four double reads on a native PointControl that start with bus.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double buv(global::Bentley.Cif.GeometryModel.SDK.PointControl* p0);

    /// <summary>
    /// Reads an int from a native PointControl.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int buw(global::Bentley.Cif.GeometryModel.SDK.PointControl* p0);

    /// <summary>
    /// A second int read from a native PointControl, same signature as buw.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int bux(global::Bentley.Cif.GeometryModel.SDK.PointControl* p0);

    /// <summary>
    /// First of three bool reads on a native PointControl (buy, buz, bva), identical in signature.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool buy(global::Bentley.Cif.GeometryModel.SDK.PointControl* p0);

    /// <summary>
    /// Bool read on a native PointControl, as with buy.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool buz(global::Bentley.Cif.GeometryModel.SDK.PointControl* p0);

    /// <summary>
    /// Last of the three bool reads on a native PointControl.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool bva(global::Bentley.Cif.GeometryModel.SDK.PointControl* p0);

    /// <summary>
    /// Reads a double from a native SecondaryAlignment.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bwg(global::Bentley.Cif.GeometryModel.SDK.SecondaryAlignment* p0);

    /// <summary>
    /// A second double read from a native SecondaryAlignment, as with bwg.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bwh(global::Bentley.Cif.GeometryModel.SDK.SecondaryAlignment* p0);

    /// <summary>
    /// Reads an int from a native SightVisibilitySection.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int bwo(global::Bentley.Cif.GeometryModel.SDK.SightVisibilitySection* p0);

    /// <summary>
    /// Reads a bool from a native SpeedColumn.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool bxm(global::Bentley.Cif.GeometryModel.SDK.SpeedColumn* p0);

    /// <summary>
    /// Reads an int from a native SpeedColumn.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int bxn(global::Bentley.Cif.GeometryModel.SDK.SpeedColumn* p0);

    /// <summary>
    /// A second bool read from a native SpeedColumn, as with bxm.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool bxo(global::Bentley.Cif.GeometryModel.SDK.SpeedColumn* p0);

    /// <summary>
    /// Returns the native SpeedLimit.Location enum nested in the Cif SpeedLimit type.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.GeometryModel.SDK.SpeedLimit.Location bxs(global::Bentley.Cif.GeometryModel.SDK.SpeedLimit* p0);

    /// <summary>
    /// Reads a double from a native SpeedLimit.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bxt(global::Bentley.Cif.GeometryModel.SDK.SpeedLimit* p0);

    /// <summary>
    /// A second double read from a native SpeedLimit, as with bxt.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bxu(global::Bentley.Cif.GeometryModel.SDK.SpeedLimit* p0);

    /// <summary>
    /// Reads a bool from a native SpeedTable.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool bxy(global::Bentley.Cif.GeometryModel.SDK.SpeedTable* p0);

    /// <summary>
    /// Reads a double from a native SpeedSection.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double byg(global::Bentley.Cif.GeometryModel.SDK.SpeedSection* p0);

    /// <summary>
    /// Reads a double from a native StationEquation, the type StationEquation_GetName takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double byl(global::Bentley.Cif.GeometryModel.SDK.StationEquation* p0);

    /// <summary>
    /// A second double read from a native StationEquation, as with byl.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bym(global::Bentley.Cif.GeometryModel.SDK.StationEquation* p0);

    /// <summary>
    /// Reads an int from a native StationPoint.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int byo(global::Bentley.Cif.GeometryModel.SDK.StationPoint* p0);

    /// <summary>
    /// Reads a double from a native StationPoint.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double byp(global::Bentley.Cif.GeometryModel.SDK.StationPoint* p0);

    /// <summary>
    /// A second double read from a native StationPoint, as with byp.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double byq(global::Bentley.Cif.GeometryModel.SDK.StationPoint* p0);

    /// <summary>
    /// Takes a StationingFormatter pointer and a double and returns a bool; unlike the plain
    /// getters it is given a value besides the object.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool bys(global::Bentley.Cif.GeometryModel.SDK.StationingFormatter* p0, double p1);

    /// <summary>
    /// Reads a double from a native Stationing, the type Alignment_GetStationing returns and
    /// Stationing_GetStationEquations takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bzj(global::Bentley.Cif.GeometryModel.SDK.Stationing* p0);

    /// <summary>
    /// A second double read from a native Stationing, as with bzj.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double bzl(global::Bentley.Cif.GeometryModel.SDK.Stationing* p0);

    /// <summary>
    /// Reads a bool from a native Stationing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool bzm(global::Bentley.Cif.GeometryModel.SDK.Stationing* p0);

    /// <summary>
    /// Reads a double from a native CorridorDrop.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double cbq(global::Bentley.Cif.GeometryModel.SDK.CorridorDrop* p0);

    /// <summary>
    /// Takes a VelocityFormatter pointer and returns the same type, the in-and-out shape of asv;
    /// VelocityFormatter_Release takes this pointer type.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.GeometryModel.SDK.VelocityFormatter* cck(global::Bentley.Cif.GeometryModel.SDK.VelocityFormatter* p0);

    /// <summary>
    /// Reads a double from a native DesignSpeed.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double cdq(global::Bentley.Cif.GeometryModel.SDK.DesignSpeed* p0);

    /// <summary>
    /// A second double read from a native DesignSpeed, as with cdq.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double cdr(global::Bentley.Cif.GeometryModel.SDK.DesignSpeed* p0);

    /// <summary>
    /// Reads an int from a native KeyStationPoint.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int cds(global::Bentley.Cif.GeometryModel.SDK.KeyStationPoint* p0);

    /// <summary>
    /// Reads a double from a native KeyStationPoint.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double cdt(global::Bentley.Cif.GeometryModel.SDK.KeyStationPoint* p0);

    /// <summary>
    /// A second double read from a native KeyStationPoint, as with cdt.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double cdu(global::Bentley.Cif.GeometryModel.SDK.KeyStationPoint* p0);

    /// <summary>
    /// Takes no arguments and returns nothing, so a failure cannot be reported through its result.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void CivilSDK_Initialize();

    /// <summary>
    /// Reads a double from a native BaseCorridorElement; it and getStartDistance share one
    /// signature, so swapping the two names would still compile.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double cpp_BaseCorridorElement_getEndDistance(global::Bentley.Cif.GeometryModel.SDK.BaseCorridorElement* p0);

    /// <summary>
    /// Start counterpart of cpp_BaseCorridorElement_getEndDistance, with the same signature.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double cpp_BaseCorridorElement_getStartDistance(global::Bentley.Cif.GeometryModel.SDK.BaseCorridorElement* p0);

    /// <summary>
    /// Same signature as ObjectCollectionBase_MoveNext and aus: an ObjectCollectionBase pointer in,
    /// a bool back.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool cpp_MoveNext(global::Bentley.Cif.SDK.ObjectCollectionBase* p0);

    /// <summary>
    /// Same signature as ObjectCollectionBase_Reset and aur: an ObjectCollectionBase pointer in,
    /// nothing back.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void cpp_Reset(global::Bentley.Cif.SDK.ObjectCollectionBase* p0);

    /// <summary>
    /// Reads the Enabled bool of a native CurveWidening.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool cpp_SDK_CurveWidening_get_Enabled(global::Bentley.Cif.GeometryModel.SDK.CurveWidening* p0);

    /// <summary>
    /// Reads a second bool of a native CurveWidening, same signature as get_Enabled.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool cpp_SDK_CurveWidening_get_UseSpiralLengthForTransition(global::Bentley.Cif.GeometryModel.SDK.CurveWidening* p0);

    /// <summary>
    /// Reads an int from a native CurveWidening; cpp_SDK_CurveWidening_GetPriority has the same
    /// signature.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int cpp_SDK_CurveWidening_GetOverlap(global::Bentley.Cif.GeometryModel.SDK.CurveWidening* p0);

    /// <summary>
    /// Reads an int from a native CurveWidening, same signature as GetOverlap.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int cpp_SDK_CurveWidening_GetPriority(global::Bentley.Cif.GeometryModel.SDK.CurveWidening* p0);

    /// <summary>
    /// Reads the Enabled bool of a native EndConditionException.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool cpp_SDK_EndConditionException_get_Enabled(global::Bentley.Cif.GeometryModel.SDK.EndConditionException* p0);

    /// <summary>
    /// Reads an int from a native EndConditionException, returned raw rather than as an enum.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int cpp_SDK_EndConditionException_GetMode(global::Bentley.Cif.GeometryModel.SDK.EndConditionException* p0);

    /// <summary>
    /// The six double getters on a native SuperElevation (this one, get_NormalCrossSlope,
    /// get_OutsideEdgeOffset, get_Width, GetEndDistance, GetStartDistance) share one signature, so
    /// only their names keep them apart.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double cpp_SDK_Superelevation_get_InsideEdgeOffset(global::Bentley.Cif.GeometryModel.SDK.SuperElevation* p0);

    /// <summary>
    /// Double read on a native SuperElevation, one of the six with the same signature.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double cpp_SDK_Superelevation_get_NormalCrossSlope(global::Bentley.Cif.GeometryModel.SDK.SuperElevation* p0);

    /// <summary>
    /// Double read on a native SuperElevation, the outside counterpart in name of
    /// get_InsideEdgeOffset.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double cpp_SDK_Superelevation_get_OutsideEdgeOffset(global::Bentley.Cif.GeometryModel.SDK.SuperElevation* p0);

    /// <summary>
    /// Returns the native SuperElevation.SuperElevationSide enum nested in the Cif SuperElevation
    /// type.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.GeometryModel.SDK.SuperElevation.SuperElevationSide cpp_SDK_Superelevation_get_SideOfCenterline(global::Bentley.Cif.GeometryModel.SDK.SuperElevation* p0);

    /// <summary>
    /// Double read on a native SuperElevation, signature as the offset getters.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double cpp_SDK_Superelevation_get_Width(global::Bentley.Cif.GeometryModel.SDK.SuperElevation* p0);

    /// <summary>
    /// Double read on a native SuperElevation; pairs in signature with GetStartDistance.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double cpp_SDK_Superelevation_GetEndDistance(global::Bentley.Cif.GeometryModel.SDK.SuperElevation* p0);

    /// <summary>
    /// Double read on a native SuperElevation; pairs in signature with GetEndDistance.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double cpp_SDK_Superelevation_GetStartDistance(global::Bentley.Cif.GeometryModel.SDK.SuperElevation* p0);

    /// <summary>
    /// Returns the Cif namespace's SuperElevationType, a different type from this assembly's
    /// SuperElevationType enum (Primary, Auxiliary) despite the shared name.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.GeometryModel.SDK.SuperElevationType cpp_SDK_Superelevation_GetSuperType(global::Bentley.Cif.GeometryModel.SDK.SuperElevation* p0);

    /// <summary>
    /// Reads a double from a native SuperElevationSection; get_StartDistance has the same
    /// signature.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double cpp_SDK_SuperElevationSection_get_EndDistance(global::Bentley.Cif.GeometryModel.SDK.SuperElevationSection* p0);

    /// <summary>
    /// Reads a double from a native SuperElevationSection, same signature as get_EndDistance.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double cpp_SDK_SuperElevationSection_get_StartDistance(global::Bentley.Cif.GeometryModel.SDK.SuperElevationSection* p0);

    /// <summary>
    /// Reads a double from a native SuperElevationTransition; get_Distance and
    /// get_NonLinearCurveLength share the signature.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double cpp_SDK_SuperElevationTransition_get_CrossSlope(global::Bentley.Cif.GeometryModel.SDK.SuperElevationTransition* p0);

    /// <summary>
    /// Double read on a native SuperElevationTransition, as with get_CrossSlope.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double cpp_SDK_SuperElevationTransition_get_Distance(global::Bentley.Cif.GeometryModel.SDK.SuperElevationTransition* p0);

    /// <summary>
    /// Reads a bool from a native SuperElevationTransition; get_IgnoreFlag is a separate native
    /// with the same signature.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool cpp_SDK_SuperElevationTransition_get_Ignore(global::Bentley.Cif.GeometryModel.SDK.SuperElevationTransition* p0);

    /// <summary>
    /// Bool read on a native SuperElevationTransition, declared apart from get_Ignore.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool cpp_SDK_SuperElevationTransition_get_IgnoreFlag(global::Bentley.Cif.GeometryModel.SDK.SuperElevationTransition* p0);

    /// <summary>
    /// Reads a bool from a native SuperElevationTransition, a separate native from get_PivotEdge,
    /// which returns an enum-typed value.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool cpp_SDK_SuperElevationTransition_get_IsLeftPivot(global::Bentley.Cif.GeometryModel.SDK.SuperElevationTransition* p0);

    /// <summary>
    /// Double read on a native SuperElevationTransition, as with get_CrossSlope.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double cpp_SDK_SuperElevationTransition_get_NonLinearCurveLength(global::Bentley.Cif.GeometryModel.SDK.SuperElevationTransition* p0);

    /// <summary>
    /// Returns the Cif namespace's PivotEdgeType, a different type from this assembly's
    /// PivotEdgeType (LeftEdge 0, RightEdge 1) of the same name.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.GeometryModel.SDK.PivotEdgeType cpp_SDK_SuperElevationTransition_get_PivotEdge(global::Bentley.Cif.GeometryModel.SDK.SuperElevationTransition* p0);

    /// <summary>
    /// Returns the Cif namespace's SuperElevationTransitionType, a different type from the managed
    /// enum of that name in this assembly.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.GeometryModel.SDK.SuperElevationTransitionType cpp_SDK_SuperElevationTransition_get_TransitionType(global::Bentley.Cif.GeometryModel.SDK.SuperElevationTransition* p0);

    /// <summary>
    /// Returns the Cif namespace's DistanceConstraintType, not this assembly's
    /// SuperElevationDistanceConstraintType.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.GeometryModel.SDK.DistanceConstraintType cpp_SDK_SuperElevationTransition_GetSuperElevationDistanceConstraintType(global::Bentley.Cif.GeometryModel.SDK.SuperElevationTransition* p0);

    /// <summary>
    /// Returns the Cif namespace's PointType for a native SuperElevationTransition.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.GeometryModel.SDK.PointType cpp_SDK_SuperElevationTransition_GetSuperElevationPointType(global::Bentley.Cif.GeometryModel.SDK.SuperElevationTransition* p0);

    /// <summary>
    /// Returns the Cif namespace's SlopeConstraintType, not this assembly's
    /// SuperElevationSlopeConstraintType.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.GeometryModel.SDK.SlopeConstraintType cpp_SDK_SuperElevationTransition_GetSuperElevationSlopeConstraintType(global::Bentley.Cif.GeometryModel.SDK.SuperElevationTransition* p0);

    /// <summary>
    /// Takes a native SuperElevation and four unnamed doubles and returns nothing; the declaration
    /// fixes only their positions, so call sites carry their meaning and order.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void cpp_Superelevation_initialize(global::Bentley.Cif.GeometryModel.SDK.SuperElevation* p0, double p1, double p2, double p3, double p4);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void delete(void* p0, ulong p1);

    /// <summary>
    /// An ObjectCollectionBase pointer in, a bool back; cpp_MoveNext and aus share this signature.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool ObjectCollectionBase_MoveNext(global::Bentley.Cif.SDK.ObjectCollectionBase* p0);

    /// <summary>
    /// An ObjectCollectionBase pointer in, nothing back; cpp_Reset and aur share this signature.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void ObjectCollectionBase_Reset(global::Bentley.Cif.SDK.ObjectCollectionBase* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.Cif.Formatting.StationFormatSettings* StationFormatSettings_Construct(global::Bentley.Cif.Formatting.StationFormatSettings* p0);

    /// <summary>
    /// Reads the delimiter as a 16-bit C# char for the Delimiter property, which follows the call
    /// with GC.KeepAlive(this).
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe char StationFormatSettings_GetDelimiter(global::Bentley.Cif.Formatting.StationFormatSettings* p0);

    /// <summary>
    /// Reads the equation value as an int for the EquationValue property.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int StationFormatSettings_GetEquationValue(global::Bentley.Cif.Formatting.StationFormatSettings* p0);

    /// <summary>
    /// Reads the flag behind the OverrideUnitLengthStation property.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe bool StationFormatSettings_GetOverrideUnitLengthStation(global::Bentley.Cif.Formatting.StationFormatSettings* p0);

    /// <summary>
    /// Reads the precision as an int for the Precision property.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int StationFormatSettings_GetPrecision(global::Bentley.Cif.Formatting.StationFormatSettings* p0);

    /// <summary>
    /// Reads the station format as a raw int, not an enum, for the StationFormat property.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int StationFormatSettings_GetStationFormat(global::Bentley.Cif.Formatting.StationFormatSettings* p0);

    /// <summary>
    /// Reads the unit station length as a double for the UnitStationLength property.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double StationFormatSettings_GetUnitStationLength(global::Bentley.Cif.Formatting.StationFormatSettings* p0);

    /// <summary>
    /// Writes the delimiter char; the Delimiter setter calls it.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void StationFormatSettings_SetDelimiter(global::Bentley.Cif.Formatting.StationFormatSettings* p0, char p1);

    /// <summary>
    /// Writes the equation value; the EquationValue setter calls it.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void StationFormatSettings_SetEquationValue(global::Bentley.Cif.Formatting.StationFormatSettings* p0, int p1);

    /// <summary>
    /// Writes the override flag; the OverrideUnitLengthStation setter calls it.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void StationFormatSettings_SetOverrideUnitLengthStation(global::Bentley.Cif.Formatting.StationFormatSettings* p0, bool p1);

    /// <summary>
    /// Writes the precision; the Precision setter passes its int straight through, with no range
    /// check on the managed side.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void StationFormatSettings_SetPrecision(global::Bentley.Cif.Formatting.StationFormatSettings* p0, int p1);

    /// <summary>
    /// Writes the station format int; the StationFormat setter passes it through as is.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void StationFormatSettings_SetStationFormat(global::Bentley.Cif.Formatting.StationFormatSettings* p0, int p1);

    /// <summary>
    /// Writes the unit station length double; the UnitStationLength setter calls it.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void StationFormatSettings_SetUnitStationLength(global::Bentley.Cif.Formatting.StationFormatSettings* p0, double p1);

    /// <summary>
    /// Takes an AccelerationFormatSettings pointer from the Cif Formatting namespace and returns
    /// nothing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void AccelerationFormatSettings_Release(Bentley.Cif.Formatting.AccelerationFormatSettings* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void AccelerationFormatter_Release(Bentley.Cif.GeometryModel.SDK.AccelerationFormatter* p0);

    /// <summary>
    /// Takes a SlopeFormatter pointer and returns nothing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void SlopeFormatter_Release(Bentley.Cif.GeometryModel.SDK.SlopeFormatter* p0);

    /// <summary>
    /// Takes a VelocityFormatSettings pointer and returns nothing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void VelocityFormatSettings_Release(Bentley.Cif.Formatting.VelocityFormatSettings* p0);

    /// <summary>
    /// Takes a VelocityFormatter pointer, the type cck takes and returns.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void VelocityFormatter_Release(global::Bentley.Cif.GeometryModel.SDK.VelocityFormatter* p0);

    /// <summary>
    /// Takes an AlignmentAdaptor pointer, the type GeometricModel_GetAlignments and
    /// GeometricModel_GetNamedAlignments return, and returns a managed Alignment of this assembly.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.Alignment AlignmentCollectionWrapper_GetCurrent(Bentley.Cif.SDK.AlignmentAdaptor* p0);

    /// <summary>
    /// Takes the same AlignmentAdaptor pointer type as AlignmentCollectionWrapper_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void AlignmentCollectionWrapper_Release(Bentley.Cif.SDK.AlignmentAdaptor* p0);

    /// <summary>
    /// Takes an AnnotationNativeCollection pointer, the type AnnotationCollectionBase_GetCurrent
    /// also takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void AnnotationCollectionBase_Release(Bentley.Cif.SDK.AnnotationNativeCollection* p0);

    /// <summary>
    /// Returns a managed Annotation from an AnnotationNativeCollection pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.Annotation AnnotationCollectionBase_GetCurrent(Bentley.Cif.SDK.AnnotationNativeCollection* p0);

    /// <summary>
    /// Takes a cu pointer; AnnotationDefinitionEnumerator_GetCurrent takes the same type.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void AnnotationDefinitionEnumerator_Release(Bentley.Cif.SDK.cu* p0);

    /// <summary>
    /// Returns a managed AnnotationDefinition from a cu pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.AnnotationDefinition AnnotationDefinitionEnumerator_GetCurrent(Bentley.Cif.SDK.cu* p0);

    /// <summary>
    /// Takes a da pointer; AnnotationGroupEnumerator_GetCurrent takes the same type.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void AnnotationGroupEnumerator_Release(Bentley.Cif.SDK.da* p0);

    /// <summary>
    /// Returns a managed AnnotationGroup from a da pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.AnnotationGroup AnnotationGroupEnumerator_GetCurrent(Bentley.Cif.SDK.da* p0);

    /// <summary>
    /// Takes an AnnotationGroupReferenceNativeCollection pointer; no GetCurrent here takes that
    /// type.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void AnnotationGroupReferenceCollectionBase_Release(Bentley.Cif.SDK.AnnotationGroupReferenceNativeCollection* p0);

    /// <summary>
    /// Takes an AnnotationProcessingGroupNativeCollection pointer and returns nothing; no
    /// GetCurrent here takes that type.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void AnnotationProcessingGroupCollectionBase_Release(Bentley.Cif.SDK.AnnotationProcessingGroupNativeCollection* p0);

    /// <summary>
    /// Takes a cy pointer, the type ApplicationObjectSettingsAdaptorEnumerator_GetCurrent takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void ApplicationObjectSettingsAdaptorEnumerator_Release(Bentley.Cif.SDK.cy* p0);

    /// <summary>
    /// Returns a managed ApplicationObjectSettings from a cy pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.ApplicationObjectSettings ApplicationObjectSettingsAdaptorEnumerator_GetCurrent(Bentley.Cif.SDK.cy* p0);

    /// <summary>
    /// Takes a cx pointer, a different type from the cy of the adaptor enumerator above.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void ApplicationObjectSettingsEnumerator_Release(Bentley.Cif.SDK.cx* p0);

    /// <summary>
    /// Returns a managed Cant from a NativeCantCollection pointer, the type
    /// GeometricModel_GetCants, Alignment_GetCants and Cant_GetProjectedCants return.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.Cant CantCollectionBase_GetCurrent(Bentley.Cif.SDK.NativeCantCollection* p0);

    /// <summary>
    /// Takes the NativeCantCollection pointer type that CantCollectionBase_GetCurrent reads.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void CantCollectionBase_Release(Bentley.Cif.SDK.NativeCantCollection* p0);

    /// <summary>
    /// Returns a managed CantStationPoint from a NativeCantStationPointCollection pointer, the type
    /// Cant_GetStationPoints returns.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.CantStationPoint CantStationPointCollectionBase_GetCurrent(Bentley.Cif.SDK.NativeCantStationPointCollection* p0);

    /// <summary>
    /// Takes the same NativeCantStationPointCollection pointer type as
    /// CantStationPointCollectionBase_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void CantStationPointCollectionBase_Release(Bentley.Cif.SDK.NativeCantStationPointCollection* p0);

    /// <summary>
    /// Takes a CivilCellNativeCollection pointer, the type CivilCellCollectionBase_GetCurrent
    /// takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void CivilCellCollectionBase_Release(Bentley.Cif.SDK.CivilCellNativeCollection* p0);

    /// <summary>
    /// Returns a managed CivilCell from a CivilCellNativeCollection pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.CivilCell CivilCellCollectionBase_GetCurrent(Bentley.Cif.SDK.CivilCellNativeCollection* p0);

    /// <summary>
    /// Takes a CorridorCollection pointer; the one native here returning a managed Corridor,
    /// NativeCollection_GetCurrent, takes a ko pointer rather than this type.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void CorridorAdaptorBase_Release(Bentley.Cif.SDK.CorridorCollection* p0);

    /// <summary>
    /// Returns a managed CorridorSurface from a kn pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.CorridorSurface CorridorSurfaceEnumeratorBase_GetCurrent(Bentley.Cif.SDK.kn* p0);

    /// <summary>
    /// Takes the kn pointer type CorridorSurfaceEnumeratorBase_GetCurrent reads.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void CorridorSurfaceEnumeratorBase_Release(Bentley.Cif.SDK.kn* p0);

    /// <summary>
    /// Takes a NativeCrossSectionCollection pointer and returns nothing; no GetCurrent here takes
    /// that type.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void CrossSectionCollectionBase_Release(Bentley.Cif.SDK.NativeCrossSectionCollection* p0);

    /// <summary>
    /// Returns a managed CurveWidening from a CurveWideningAdaptor pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.CurveWidening CurveWideningCollectionWrapper_GetCurrent(Bentley.Cif.SDK.CurveWideningAdaptor* p0);

    /// <summary>
    /// Takes the same CurveWideningAdaptor pointer type as
    /// CurveWideningCollectionWrapper_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void CurveWideningCollectionWrapper_Release(Bentley.Cif.SDK.CurveWideningAdaptor* p0);

    /// <summary>
    /// Returns a managed DesignSpeed from a DesignSpeedCollection pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.DesignSpeed DesignSpeedCollectionCursor_GetCurrent(Bentley.Cif.SDK.DesignSpeedCollection* p0);

    /// <summary>
    /// Takes the same DesignSpeedCollection pointer type as DesignSpeedCollectionCursor_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void DesignSpeedCollectionCursor_Release(Bentley.Cif.SDK.DesignSpeedCollection* p0);

    /// <summary>
    /// Returns a managed EndConditionException from an EndConditionExceptionAdaptor pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.EndConditionException EndConditionCollectionWrapper_GetCurrent(Bentley.Cif.SDK.EndConditionExceptionAdaptor* p0);

    /// <summary>
    /// Takes the same EndConditionExceptionAdaptor pointer type as
    /// EndConditionCollectionWrapper_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void EndConditionCollectionWrapper_Release(Bentley.Cif.SDK.EndConditionExceptionAdaptor* p0);

    /// <summary>
    /// Takes a cz pointer, the type FeatureDefinitionEnumerator_GetCurrent takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void FeatureDefinitionEnumerator_Release(Bentley.Cif.SDK.cz* p0);

    /// <summary>
    /// Returns a managed FeatureDefinition from a cz pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.FeatureDefinition FeatureDefinitionEnumerator_GetCurrent(Bentley.Cif.SDK.cz* p0);

    /// <summary>
    /// Takes a NativeFeaturizedCollection pointer, the type FeaturizedCollectionWrapper_GetCurrent
    /// takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void FeaturizedCollectionWrapper_Release(global::Bentley.Cif.SDK.NativeFeaturizedCollection* p0);

    /// <summary>
    /// Returns a managed FeaturizedModelEntity from a NativeFeaturizedCollection pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.FeaturizedModelEntity FeaturizedCollectionWrapper_GetCurrent(global::Bentley.Cif.SDK.NativeFeaturizedCollection* p0);

    /// <summary>
    /// Returns a managed FlowModelComponent from a FlowModelComponentCollection pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.FlowModelComponent FlowModelComponentAdaptorBase_GetCurrent(Bentley.Cif.SDK.FlowModelComponentCollection* p0);

    /// <summary>
    /// Takes the same FlowModelComponentCollection pointer type as
    /// FlowModelComponentAdaptorBase_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void FlowModelComponentAdaptorBase_Release(Bentley.Cif.SDK.FlowModelComponentCollection* p0);

    /// <summary>
    /// Takes a NativeGeometricSpaceCollection pointer and returns nothing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void GeometricSpaceCollectionBase_Release(global::Bentley.Cif.SDK.NativeGeometricSpaceCollection* p0);

    /// <summary>
    /// Takes a cv pointer, the type GeometryPresentationEnumerator_GetCurrent takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void GeometryPresentationEnumerator_Release(Bentley.Cif.SDK.cv* p0);

    /// <summary>
    /// Returns a managed GeometryPresentation from a cv pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.GeometryPresentation GeometryPresentationEnumerator_GetCurrent(Bentley.Cif.SDK.cv* p0);

    /// <summary>
    /// Takes an ImportedEntitiesCollection pointer, a different type from the
    /// ImportedEntityCollection of the two natives after it.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void ImportedEntitiesAdaptorBase_Release(Bentley.Cif.SDK.ImportedEntitiesCollection* p0);

    /// <summary>
    /// Returns a managed ImportedEntity from an ImportedEntityCollection pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.ImportedEntity ImportedEntityAdaptorBase_GetCurrent(Bentley.Cif.SDK.ImportedEntityCollection* p0);

    /// <summary>
    /// Takes the same ImportedEntityCollection pointer type as
    /// ImportedEntityAdaptorBase_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void ImportedEntityAdaptorBase_Release(Bentley.Cif.SDK.ImportedEntityCollection* p0);

    /// <summary>
    /// Takes a NativeItemCollection pointer and returns nothing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void ItemCollectionBase_Release(Bentley.Cif.SDK.NativeItemCollection* p0);

    /// <summary>
    /// Takes a NativeKeyStationListCollection pointer, the type Alignment_GetKeyStationLists
    /// returns.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void KeyStationListCollectionBase_Release(global::Bentley.Cif.SDK.NativeKeyStationListCollection* p0);

    /// <summary>
    /// Returns a managed KeyStationList from a NativeKeyStationListCollection pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.KeyStationList KeyStationListCollectionBase_GetCurrent(global::Bentley.Cif.SDK.NativeKeyStationListCollection* p0);

    /// <summary>
    /// Takes a NativeKeyStationListSetCollection pointer, a type apart from the KeyStationList
    /// collection above.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void KeyStationListSetCollectionBase_Release(global::Bentley.Cif.SDK.NativeKeyStationListSetCollection* p0);

    /// <summary>
    /// Takes a NativeKeyStationPointCollection pointer, the type
    /// KeyStationPointCollectionBase_GetCurrent takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void KeyStationPointCollectionBase_Release(global::Bentley.Cif.SDK.NativeKeyStationPointCollection* p0);

    /// <summary>
    /// Returns a managed KeyStationPoint from a NativeKeyStationPointCollection pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.KeyStationPoint KeyStationPointCollectionBase_GetCurrent(global::Bentley.Cif.SDK.NativeKeyStationPointCollection* p0);

    /// <summary>
    /// Returns a managed LinearAssociatedSpace from a LinearAssociatedSpaceCollection pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.LinearAssociatedSpace LinearAssociatedSpaceCollectionCursor_GetCurrent(Bentley.Cif.SDK.LinearAssociatedSpaceCollection* p0);

    /// <summary>
    /// Takes the same LinearAssociatedSpaceCollection pointer type as
    /// LinearAssociatedSpaceCollectionCursor_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void LinearAssociatedSpaceCollectionCursor_Release(Bentley.Cif.SDK.LinearAssociatedSpaceCollection* p0);

    /// <summary>
    /// Returns a managed LinearEntity3d from a NativeLinear3dCollection pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.LinearEntity3d LinearEntity3dCollectionBase_GetCurrent(Bentley.Cif.SDK.NativeLinear3dCollection* p0);

    /// <summary>
    /// Takes the same NativeLinear3dCollection pointer type as
    /// LinearEntity3dCollectionBase_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void LinearEntity3dCollectionBase_Release(Bentley.Cif.SDK.NativeLinear3dCollection* p0);

    /// <summary>
    /// Takes a NamedBoundaryAdaptor pointer and returns nothing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void NamedBoundaryCollectionWrapper_Release(Bentley.Cif.SDK.NamedBoundaryAdaptor* p0);

    /// <summary>
    /// Takes a NativeAlignmentCollection pointer, a type apart from the AlignmentAdaptor that
    /// AlignmentCollectionWrapper_GetCurrent reads.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void NativeAlignmentEnumeratorBase_Release(Bentley.Cif.SDK.NativeAlignmentCollection* p0);

    /// <summary>
    /// Takes a ko pointer, the type NativeCollection_GetCurrent takes; despite the similar names it
    /// is not the NativeCollection type of the Cursor and Enumerator releases below.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void NativeCollection_Release(Bentley.Cif.SDK.ko* p0);

    /// <summary>
    /// Returns a managed Corridor from a ko pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.Corridor NativeCollection_GetCurrent(Bentley.Cif.SDK.ko* p0);

    /// <summary>
    /// Takes a Bentley.Cif.SDK.NativeCollection pointer, the same type
    /// NativeCollectionEnumerator_Release takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void NativeCollectionCursor_Release(Bentley.Cif.SDK.NativeCollection* p0);

    /// <summary>
    /// Same pointer type as NativeCollectionCursor_Release, declared as a separate native.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void NativeCollectionEnumerator_Release(Bentley.Cif.SDK.NativeCollection* p0);

    /// <summary>
    /// Takes a NativeConicSlopeCollection pointer, the type
    /// NativeConicSlopeEnumeratorBase_GetCurrent takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void NativeConicSlopeEnumeratorBase_Release(Bentley.Cif.SDK.NativeConicSlopeCollection* p0);

    /// <summary>
    /// Returns a managed ConicSlope from a NativeConicSlopeCollection pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.ConicSlope NativeConicSlopeEnumeratorBase_GetCurrent(Bentley.Cif.SDK.NativeConicSlopeCollection* p0);

    /// <summary>
    /// Takes a NativeKeyStationCollection pointer, the type
    /// NativeKeyStationEnumeratorBase_GetCurrent takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void NativeKeyStationEnumeratorBase_Release(Bentley.Cif.SDK.NativeKeyStationCollection* p0);

    /// <summary>
    /// Returns a managed KeyStation from a NativeKeyStationCollection pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.KeyStation NativeKeyStationEnumeratorBase_GetCurrent(Bentley.Cif.SDK.NativeKeyStationCollection* p0);

    /// <summary>
    /// Takes a NativeObjectCollection pointer and returns nothing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void NativeObjectEnumeratorBase_Release(Bentley.Cif.SDK.NativeObjectCollection* p0);

    /// <summary>
    /// Takes a NativeSequenceCollection pointer and returns nothing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void NativeSequenceCursor_Release(Bentley.Cif.SDK.NativeSequenceCollection* p0);

    /// <summary>
    /// Takes a NativeSpaceCollection pointer and returns nothing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void NativeSpaceEnumeratorBase_Release(Bentley.Cif.SDK.NativeSpaceCollection* p0);

    /// <summary>
    /// Takes a NativeTemplateDropCollection pointer, the type
    /// NativeTemplateDropEnumeratorBase_GetCurrent takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void NativeTemplateDropEnumeratorBase_Release(Bentley.Cif.SDK.NativeTemplateDropCollection* p0);

    /// <summary>
    /// Returns a managed TemplateDrop from a NativeTemplateDropCollection pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.TemplateDrop NativeTemplateDropEnumeratorBase_GetCurrent(Bentley.Cif.SDK.NativeTemplateDropCollection* p0);

    /// <summary>
    /// Returns a managed ParametricConstraint from a km pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.ParametricConstraint ParametricConstraintEnumeratorBase_GetCurrent(Bentley.Cif.SDK.km* p0);

    /// <summary>
    /// Takes the same km pointer type as ParametricConstraintEnumeratorBase_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void ParametricConstraintEnumeratorBase_Release(Bentley.Cif.SDK.km* p0);

    /// <summary>
    /// Takes a ct pointer and returns nothing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void PlanNamedBoundaryEnumerator_Release(Bentley.Cif.SDK.ct* p0);

    /// <summary>
    /// Returns a managed PointControl from a kj pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.PointControl PointControlEnumeratorBase_GetCurrent(Bentley.Cif.SDK.kj* p0);

    /// <summary>
    /// Takes the same kj pointer type as PointControlEnumeratorBase_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void PointControlEnumeratorBase_Release(Bentley.Cif.SDK.kj* p0);

    /// <summary>
    /// Returns a managed PointEntity2d from a PointEntity2dCollection pointer, the type
    /// GeometricModel_GetPointEntities2d returns.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.PointEntity2d PointEntity2dAdaptorBase_GetCurrent(Bentley.Cif.SDK.PointEntity2dCollection* p0);

    /// <summary>
    /// Takes the same PointEntity2dCollection pointer type as PointEntity2dAdaptorBase_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void PointEntity2dAdaptorBase_Release(Bentley.Cif.SDK.PointEntity2dCollection* p0);

    /// <summary>
    /// Takes a NativePointEntity3dCollection pointer, the type
    /// PointEntity3dEnumeratorBase_GetCurrent takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void PointEntity3dEnumeratorBase_Release(Bentley.Cif.SDK.NativePointEntity3dCollection* p0);

    /// <summary>
    /// Returns a managed PointEntity3d from a NativePointEntity3dCollection pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.PointEntity3d PointEntity3dEnumeratorBase_GetCurrent(Bentley.Cif.SDK.NativePointEntity3dCollection* p0);

    /// <summary>
    /// Takes a cw pointer, a type apart from the cv of GeometryPresentationEnumerator.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void PointGeometryPresentationEnumerator_Release(Bentley.Cif.SDK.cw* p0);

    /// <summary>
    /// Takes a NativePointGroupCollection pointer and returns nothing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void PointGroupEnumeratorBase_Release(Bentley.Cif.SDK.NativePointGroupCollection* p0);

    /// <summary>
    /// Returns a managed Profile from a NativeProfileCollection pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.Profile ProfileCollectionBase_GetCurrent(Bentley.Cif.SDK.NativeProfileCollection* p0);

    /// <summary>
    /// Takes the same NativeProfileCollection pointer type as ProfileCollectionBase_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void ProfileCollectionBase_Release(Bentley.Cif.SDK.NativeProfileCollection* p0);

    /// <summary>
    /// Takes a cs pointer and returns nothing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void ProfileNamedBoundaryEnumerator_Release(Bentley.Cif.SDK.cs* p0);

    /// <summary>
    /// Takes a ProfilePointCollection pointer and returns nothing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void ProfilePointAdaptorBase_Release(Bentley.Cif.SDK.ProfilePointCollection* p0);

    /// <summary>
    /// Takes a RoleNativeCollection pointer and returns nothing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void RoleCollectionBase_Release(Bentley.Cif.SDK.RoleNativeCollection* p0);

    /// <summary>
    /// Takes a RoleSetOverridesNativeCollection pointer, the type
    /// RoleSetOverridesCollectionBase_GetCurrent takes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void RoleSetOverridesCollectionBase_Release(Bentley.Cif.SDK.RoleSetOverridesNativeCollection* p0);

    /// <summary>
    /// Returns a managed RoleSetOverrides from a RoleSetOverridesNativeCollection pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.RoleSetOverrides RoleSetOverridesCollectionBase_GetCurrent(Bentley.Cif.SDK.RoleSetOverridesNativeCollection* p0);

    /// <summary>
    /// Returns a managed ScalableMeshSurface from a ScalableMeshSurfaceCollection pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.ScalableMeshSurface ScalableMeshSurfaceAdaptorBase_GetCurrent(Bentley.Cif.SDK.ScalableMeshSurfaceCollection* p0);

    /// <summary>
    /// Takes the same ScalableMeshSurfaceCollection pointer type as
    /// ScalableMeshSurfaceAdaptorBase_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void ScalableMeshSurfaceAdaptorBase_Release(Bentley.Cif.SDK.ScalableMeshSurfaceCollection* p0);

    /// <summary>
    /// Returns a managed SecondaryAlignment from a kk pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.SecondaryAlignment SecondaryAlignmentEnumeratorBase_GetCurrent(Bentley.Cif.SDK.kk* p0);

    /// <summary>
    /// Takes the same kk pointer type as SecondaryAlignmentEnumeratorBase_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void SecondaryAlignmentEnumeratorBase_Release(Bentley.Cif.SDK.kk* p0);

    /// <summary>
    /// Returns a managed SightVisibilitySection from a NativeSightVisibilitySectionCollection
    /// pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.SightVisibilitySection SightVisibilitySectionCollectionBase_GetCurrent(Bentley.Cif.SDK.NativeSightVisibilitySectionCollection* p0);

    /// <summary>
    /// Takes the same NativeSightVisibilitySectionCollection pointer type as its GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void SightVisibilitySectionCollectionBase_Release(Bentley.Cif.SDK.NativeSightVisibilitySectionCollection* p0);

    /// <summary>
    /// Returns a managed SpeedColumn from a SpeedColumnCollection pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.SpeedColumn SpeedColumnCollectionCursor_GetCurrent(Bentley.Cif.SDK.SpeedColumnCollection* p0);

    /// <summary>
    /// Takes the same SpeedColumnCollection pointer type as SpeedColumnCollectionCursor_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void SpeedColumnCollectionCursor_Release(Bentley.Cif.SDK.SpeedColumnCollection* p0);

    /// <summary>
    /// Returns a managed SpeedLimit from a SpeedLimitCollection pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.SpeedLimit SpeedLimitCollectionCursor_GetCurrent(Bentley.Cif.SDK.SpeedLimitCollection* p0);

    /// <summary>
    /// Takes the same SpeedLimitCollection pointer type as SpeedLimitCollectionCursor_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void SpeedLimitCollectionCursor_Release(Bentley.Cif.SDK.SpeedLimitCollection* p0);

    /// <summary>
    /// Returns a managed SpeedSection from a SpeedSectionCollection pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.SpeedSection SpeedSectionCollectionCursor_GetCurrent(Bentley.Cif.SDK.SpeedSectionCollection* p0);

    /// <summary>
    /// Takes the same SpeedSectionCollection pointer type as
    /// SpeedSectionCollectionCursor_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void SpeedSectionCollectionCursor_Release(Bentley.Cif.SDK.SpeedSectionCollection* p0);

    /// <summary>
    /// Takes a NativeStationEquationCollection pointer, the type Stationing_GetStationEquations
    /// returns.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void StationEquationCollectionBase_Release(global::Bentley.Cif.SDK.NativeStationEquationCollection* p0);

    /// <summary>
    /// Returns a managed StationEquation from a NativeStationEquationCollection pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.StationEquation StationEquationCollectionBase_GetCurrent(global::Bentley.Cif.SDK.NativeStationEquationCollection* p0);

    /// <summary>
    /// Returns a managed SuperElevation from a SuperElevationAdaptor pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevation SuperElevationCollectionWrapper_GetCurrent(Bentley.Cif.SDK.SuperElevationAdaptor* p0);

    /// <summary>
    /// Takes the same SuperElevationAdaptor pointer type as
    /// SuperElevationCollectionWrapper_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void SuperElevationCollectionWrapper_Release(Bentley.Cif.SDK.SuperElevationAdaptor* p0);

    /// <summary>
    /// Returns a managed SuperElevationSection from a SuperElevationSectionAdaptor pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevationSection SuperElevationSectionCollectionWrapper_GetCurrent(Bentley.Cif.SDK.SuperElevationSectionAdaptor* p0);

    /// <summary>
    /// Takes the same SuperElevationSectionAdaptor pointer type as
    /// SuperElevationSectionCollectionWrapper_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void SuperElevationSectionCollectionWrapper_Release(Bentley.Cif.SDK.SuperElevationSectionAdaptor* p0);

    /// <summary>
    /// Returns a managed SuperElevationTransition from a SuperElevationTransitionAdaptor pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition SuperElevationTransitionCollectionWrapper_GetCurrent(Bentley.Cif.SDK.SuperElevationTransitionAdaptor* p0);

    /// <summary>
    /// Takes the same SuperElevationTransitionAdaptor pointer type as
    /// SuperElevationTransitionCollectionWrapper_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void SuperElevationTransitionCollectionWrapper_Release(Bentley.Cif.SDK.SuperElevationTransitionAdaptor* p0);

    /// <summary>
    /// Takes a SurfaceEntityCollection pointer and returns nothing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void SurfaceEntityAdaptorBase_Release(Bentley.Cif.SDK.SurfaceEntityCollection* p0);

    /// <summary>
    /// Returns a managed TerrainSurface from a TerrainSurfaceCollection pointer, the type
    /// GeometricModel_GetTerrainSurfaces returns.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.TerrainSurface TerrainSurfaceAdaptorBase_GetCurrent(Bentley.Cif.SDK.TerrainSurfaceCollection* p0);

    /// <summary>
    /// Takes the same TerrainSurfaceCollection pointer type as
    /// TerrainSurfaceAdaptorBase_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void TerrainSurfaceAdaptorBase_Release(Bentley.Cif.SDK.TerrainSurfaceCollection* p0);

    /// <summary>
    /// Returns a managed Transition from a kl pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe global::Bentley.RalmeNo.GeometryModel.SDK.Transition TransitionEnumeratorBase_GetCurrent(Bentley.Cif.SDK.kl* p0);

    /// <summary>
    /// Takes the same kl pointer type as TransitionEnumeratorBase_GetCurrent.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void TransitionEnumeratorBase_Release(Bentley.Cif.SDK.kl* p0);

    /// <summary>
    /// Takes a cr pointer and returns nothing, like the plan and profile NamedBoundaryEnumerator
    /// releases on ct and cs.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void XSectionNamedBoundaryEnumerator_Release(Bentley.Cif.SDK.cr* p0);

}
