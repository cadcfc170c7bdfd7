// The module class of this mixed-mode assembly: the native functions its managed code calls, declared without bodies
// (the native SDK is not in the tree).
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.InRoads.Sdk;

internal static partial class Module1
{
    /// <summary>
    /// Every declaration in this class has no body. MethodImplOptions.Unmanaged marks its
    /// implementation as native code inside this mixed-mode assembly, PreserveSig keeps the
    /// signature exactly as written, and SuppressUnmanagedCodeSecurity drops the runtime's
    /// unmanaged-code permission check on each call. The @ lets the C# keyword new serve as this
    /// method's name; it takes a uint and hands back an untyped pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void* @new(uint p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void delete(void* p0);

    /// <summary>
    /// Pointer arguments cross to native code raw. Anything they address in managed memory must be
    /// pinned with fixed for the call, or the garbage collector could move it while the native side
    /// reads it.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoAddHorizontalEventPointFromStationOffset(void* p0, void* p1, void* p2, double p3, double p4, void* p5);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoAddHorizontalEventPointFromXY(void* p0, void* p1, void* p2, double p3, double p4, double p5, void* p6);

    /// <summary>
    /// Five doubles sit between the three leading pointers and the trailing pointer, and only their
    /// order tells them apart at a call; the int result is all a caller gets back.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoAddHorizontalRegressionPoint(void* p0, void* p1, void* p2, double p3, double p4, double p5, double p6, double p7, void* p8);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoAddRegressionPointsToCogoBuffer(void* p0);

    /// <summary>
    /// The vertical forms take one pointer fewer than the horizontal ones before their doubles.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoAddVerticalEventPoint(void* p0, void* p1, double p2, double p3, void* p4);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoAddVerticalRegressionPoint(void* p0, void* p1, double p2, double p3, void* p4);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoAlignmentTranspose(void* p0);

    /// <summary>
    /// CantAlignmentCollection.UpdateCollection calls this for each index from 0 up to one below
    /// the count that CsMcdSSSDK.scadSDK_cogoCountNumberOfCantAlignments gives for the same
    /// alignment. It wraps each pointer in a CantAlignment along with that parent alignment.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe ALGalign* scadSDK_cogoCantAlignmentByIndex(ALGalign* p0, int p1);

    /// <summary>
    /// HorizontalCircle's constructor calls this once with the circle's element and its alignment,
    /// and stores the int it returns in ChordDefinition.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoCircleChordDefinition(ALGele* p0, ALGalign* p1);

    /// <summary>
    /// Takes no arguments, so its result cannot depend on any record the caller passes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoCountNumberOfProjects();

    /// <summary>
    /// Declared with an untyped pointer, yet VerticalAlignmentCollection passes its parent
    /// horizontal ALGalign*, which C# converts to void* implicitly. The result bounds the indexes
    /// given to scadSDK_cogoVerticalByIndex.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoCountNumberOfVerticals(void* p0);

    /// <summary>
    /// CurveSet.First passes false and CurveSet.Last passes true as the last argument, with the
    /// set's horizontal alignment and index. Each result goes straight to AlignmentElement.Create.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe ALGele* scadSDK_cogoCurveSetElement(ALGalign* p0, int p1, bool p2);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoDeleteStationEquationsAll(void* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoFixDiscontinuities(void* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoHorizontalAlignmentSetCurveType(void* p0, int p1);

    /// <summary>
    /// HorizontalAlignmentCollection fetches each index below the count that
    /// InRoadsSDKPort.scadSDK_cogoCountNumberOfHorizontals gives for the same project.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe ALGalign* scadSDK_cogoHorizontalByIndex(ALGproject* p0, int p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoInsertStationEquation(void* p0, void* p1, double p2, double p3, double p4, double p5, double p6, void* p7);

    /// <summary>
    /// CogoPointBuffer's constructor calls this once and keeps the alignment pointer it returns.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe ALGalign* scadSDK_cogoPointBufferAlignment(ALGproject* p0);

    /// <summary>
    /// Takes a plain int index with no project record, unlike the ByIndex functions here that index
    /// within a project or an alignment.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe ALGproject* scadSDK_cogoProjectByIndex(int p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoRemoveVerticalAlignment(void* p0, void* p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoSetActiveVerticalAlignment(void* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoSetInitialStationing(void* p0, double p1);

    /// <summary>
    /// Takes two pointers and six doubles, while the vertical form below takes one pointer and four
    /// doubles.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoTransformHorizontalAlignment(void* p0, void* p1, double p2, double p3, double p4, double p5, double p6, double p7);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoTransformVerticalAlignment(void* p0, double p1, double p2, double p3, double p4);

    /// <summary>
    /// TurnoutsCollection indexes this from 0 to one below the count from
    /// InRoadsSDKPort.scadSDK_cogoCountNumberOfTurnouts for the same project.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe ALGalign* scadSDK_cogoTurnoutByIndex(ALGproject* p0, int p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoVerticalAlignmentChangeToCirculars(void* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoVerticalAlignmentChangeToParabolas(void* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_cogoVerticalAlignmentSetCurveType(void* p0, int p1);

    /// <summary>
    /// Indexed within a horizontal alignment, not a project: the first argument is the parent
    /// horizontal that VerticalAlignmentCollection holds.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe ALGalign* scadSDK_cogoVerticalByIndex(ALGalign* p0, int p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_dtmCopyPortionOfSurface(int p0, void* p1, void* p2, void* p3);

    /// <summary>
    /// SurfaceCollection uses this count, which takes no arguments, as the bound for its
    /// scadSDK_dtmSurfaceByIndex calls.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_dtmCountNumberOfSurfaces();

    /// <summary>
    /// TriangleCollection.Update uses this count as the bound for scadSDK_dtmTriangleByIndex on the
    /// same surface.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_dtmCountTriangles(CIVdtmsrf* p0);

    /// <summary>
    /// Surface.FindTriangle passes a plan X and Y and a pinned three-element DPoint3d array. It
    /// reads the returned int as a vertex count and copies only the first min(count, 3) entries, so
    /// a zero or negative result yields no vertices.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_dtmFindTriangle(CIVdtmsrf* p0, double p1, double p2, DPoint3d* p3);

    /// <summary>
    /// Indexed by a plain int across all surfaces, matching the count from
    /// scadSDK_dtmCountNumberOfSurfaces.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe CIVdtmsrf* scadSDK_dtmSurfaceByIndex(int p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_dtmSurfaceDelete(void* p0, int p1);

    /// <summary>
    /// Eleven arguments: seven untyped pointers, then three ints, then a last pointer. The types do
    /// not tell the pointers apart, so only their order does.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_dtmSurfaceInfoSet(void* p0, void* p1, void* p2, void* p3, void* p4, void* p5, void* p6, int p7, int p8, int p9, void* p10);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_dtmSurfaceObjectToLandXML(void* p0, void* p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_dtmSurfaceSave(void* p0, void* p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_dtmSurfaceToLandXML(void* p0, void* p1);

    /// <summary>
    /// SurfaceTotals.GetValue passes its which argument straight through as the int selector and
    /// returns the result unchanged.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_dtmSurfaceTotal(CIVdtmsrf* p0, int p1);

    /// <summary>
    /// Each returned triangle pointer is wrapped in a Triangle together with the surface pointer it
    /// came from.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe CIVdtmtin* scadSDK_dtmTriangleByIndex(CIVdtmsrf* p0, int p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_ftrClear(void* p0);

    /// <summary>
    /// FeatureCollection.Update uses this count as the bound for scadSDK_ftrFeatureByIndex on the
    /// same surface.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_ftrCountFeatures(CIVdtmsrf* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_ftrDeleteFromDTM(void* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_ftrDestroy(void* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_ftrEnableTriangulation(void* p0, int p1);

    /// <summary>
    /// Returns an untyped pointer, which Feature wraps together with the surface pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void* scadSDK_ftrFeatureByIndex(CIVdtmsrf* p0, int p1);

    /// <summary>
    /// Returns a raw char*; turning it into a string with new string(char*) copies characters up to
    /// the first null character.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe char* scadSDK_ftrGetStyle(void* p0, int p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_ftrIsTriangulationEnabled(void* p0);

    /// <summary>
    /// Takes the feature as an untyped pointer but the surface as a typed CIVdtmsrf*, followed by
    /// two ints.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_ftrSaveToDTM(void* p0, CIVdtmsrf* p1, int p2, int p3);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_ftrSetDescription(void* p0, void* p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_ftrSetName(void* p0, void* p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_ftrSetParentName(void* p0, void* p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_ftrSetPointDensity(void* p0, double p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_ftrSetType(void* p0, int p1);

    /// <summary>
    /// ProfileSurface's constructor stores this count for a set, profile and surface index, passed
    /// in that order.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_profileCountCoordinates(int p0, int p1, int p2);

    /// <summary>
    /// ProfileSet's constructor stores this count for its set index.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_profileCountProfiles(int p0);

    /// <summary>
    /// ProfileSetCollection.RescanProfileSets stores this as its Count.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_profileCountSets();

    /// <summary>
    /// ProfileSurfaceCollection's constructor stores this for a set and a profile index.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_profileCountSurfaces(int p0, int p1);

    /// <summary>
    /// CrossSectionSurface's constructor stores this for a set, section and surface index.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_xsectionCountCoordinates(int p0, int p1, int p2);

    /// <summary>
    /// CrossSectionSet's constructor stores this count for its set index.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_xsectionCountSections(int p0);

    /// <summary>
    /// CrossSectionSetCollection.RescanCrossSectionSets stores this as its Count.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_xsectionCountSets();

    /// <summary>
    /// CrossSectionSurfaceCollection's constructor stores this for a set and a section index.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int scadSDK_xsectionCountSurfaces(int p0, int p1);

    /// <summary>
    /// Unlike the int-returning counts beside it, this returns a double for a set and section
    /// index.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe double scadSDK_xsectionGetInternalStation(int p0, int p1);
}
