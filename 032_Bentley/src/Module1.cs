// The module class of this mixed-mode assembly: the native functions its managed code calls, declared without
// bodies (the native terrain engine is not in the tree).
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using Bentley.GeometryNET;
using Bentley.TerrainModel;
using Bentley.TerrainModelNET;

internal class Module1
{
  /// <summary>
  /// Returns a raw DTMStatusInt, and nothing here turns a failing status into an exception. A
  /// caller has to test it, as the DTM methods in this document do by casting the status to int and
  /// passing it to DTMException.CheckForErrorStatus.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt acl(BcDTM* dtm);

  /// <summary>
  /// SuppressUnmanagedCodeSecurity is on every declaration in this class and drops the runtime's
  /// permission demand on the callers' stack for each native call. The DTMAccessMode value crosses
  /// as its underlying integer.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt acp(BcDTM* dtm, DTMAccessMode mode);

  /// <summary>
  /// Takes the same pair of int sizes, initialPointSize and incrementalPointSize, as createDtm.
  /// Nothing checks their range on the managed side, so zero or negative values reach the native
  /// code unchanged.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt adf(BcDTM* dtm, int initialPointSize, int incrementalPointSize);

  /// <summary>
  /// The BcDTM pointer passes through as is, so a null or already released pointer is not caught
  /// here. Callers keep the owning wrapper reachable across the call, as the GC.KeepAlive(this)
  /// after each native call in DTM does.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt adg(BcDTM* dtm);

  /// <summary>
  /// The flags cross as an unsigned 32-bit value, bit for bit, so any combination of bits passes
  /// unchanged.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt adj(BcDTM* dtm, uint flags);

  /// <summary>
  /// Returns a DTMState rather than a DTMStatusInt, so the result is a value to read and not a
  /// status to hand to CheckForErrorStatus.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMState adr(BcDTM* dtm);

  /// <summary>
  /// Status-only call on one DTM pointer; test its result as for acl.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt ads(BcDTM* dtm);

  /// <summary>
  /// Same shape as ads: one DTM pointer in, a DTMStatusInt out.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt adt(BcDTM* dtm);

  /// <summary>
  /// The user tag is a 64-bit long, the same width as DTMUserTagRange.Low and High and as what
  /// getDtmUserTag returns, so no narrowing happens between them.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt adx(BcDTM* dtm, long userTag);

  /// <summary>
  /// Feature ids are 64-bit here as well, matching the return type of getDtmFeatureId.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt adz(BcDTM* dtm, long featureId);

  /// <summary>
  /// Both factors are doubles passed by value. The managed side applies no check, so a zero or
  /// negative factor is left to the native code.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt aee(BcDTM* dtm, double xyFactor, double zFactor);

  /// <summary>
  /// Takes one elevation, a double passed by value, besides the DTM pointer.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt afb(BcDTM* dtm, double elevation);

  /// <summary>
  /// Takes a second native DTM. The wrappers owning both pointers have to stay reachable until the
  /// call returns, because the garbage collector does not track raw pointers.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt aff(BcDTM* dtm, BcDTM* other);

  /// <summary>
  /// Same two-DTM shape as aff, with the two pointer arguments in the declared order.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt afo(BcDTM* dtm, BcDTM* other);

  /// <summary>
  /// Same two-DTM shape as aff and afo.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt afp(BcDTM* dtm, BcDTM* other);

  /// <summary>
  /// Unlike the status-returning calls around it, returns a plain int.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int afv(BcDTM* dtm);

  /// <summary>
  /// Takes an IDTM pointer rather than a BcDTM one, and returns a 64-bit long.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe long afw(IDTM* dtm);

  /// <summary>
  /// Status-only call on one DTM pointer, like agd's neighbour age below.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt agd(BcDTM* dtm);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt age(BcDTM* dtm);

  /// <summary>
  /// DTMCleanupFlags crosses as its underlying integer, so any value of the enum, combined or not,
  /// passes unchanged.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt agf(BcDTM* dtm, DTMCleanupFlags flags);

  /// <summary>
  /// The two tolerances and maxSide are doubles and edgeOption is an int, all passed by value. The
  /// declaration places no bounds on them.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt agh(BcDTM* dtm, double pointTol, double lineTol, int edgeOption, double maxSide);

  /// <summary>
  /// The @ lets the C# keyword delete serve as the member name. The call takes an untyped pointer
  /// and a 64-bit size and returns nothing, so it gives no sign of failure.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void @delete(void* memory, ulong size);

  /// <summary>
  /// Takes a ReleaseMarshaller pointer, the type getReleaseMarshaller returns, together with an
  /// IRefCounted pointer, the type addRef also takes.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void release(ReleaseMarshaller* marshaller, IRefCounted* refCounted);

  /// <summary>
  /// MarshalAs U1 reads the return as a single byte, the size of a C++ bool. Without it the
  /// marshaller would assume a four-byte Win32 BOOL and could read bytes the native code never set.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAs(UnmanagedType.U1)]
  internal static extern unsafe bool getSort(Bentley.TerrainModel.DTMFeatureEnumerator* enumerator);

  /// <summary>
  /// The U1 on the parameter sends the flag as one byte, for the same reason as the return of
  /// getSort.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void setSort(Bentley.TerrainModel.DTMFeatureEnumerator* enumerator, [MarshalAs(UnmanagedType.U1)] bool value);

  /// <summary>
  /// Forms a getter/setter pair with setReadSourceFeatures on the same enumerator pointer; both use
  /// one-byte bools.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAs(UnmanagedType.U1)]
  internal static extern unsafe bool getReadSourceFeatures(Bentley.TerrainModel.DTMFeatureEnumerator* enumerator);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void setReadSourceFeatures(Bentley.TerrainModel.DTMFeatureEnumerator* enumerator, [MarshalAs(UnmanagedType.U1)] bool value);

  /// <summary>
  /// The two bounds match the Low and High of DTMUserTagRange. A range built from one tag, for
  /// example new DTMUserTagRange(42), gives low and high both 42.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void setUserTagRange(Bentley.TerrainModel.DTMFeatureEnumerator* enumerator, long low, long high);

  /// <summary>
  /// includeAllFeatures and excludeAllFeatures take only the enumerator and return nothing, so no
  /// status reports their outcome.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void includeAllFeatures(Bentley.TerrainModel.DTMFeatureEnumerator* enumerator);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void excludeAllFeatures(Bentley.TerrainModel.DTMFeatureEnumerator* enumerator);

  /// <summary>
  /// The type is the native global DTMFeatureType, not the DTMFeatureType that JoinFeatures takes.
  /// Managed values must be cast to it, as JoinFeatures does with
  /// (global::DTMFeatureType)featureType.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void includeFeature(Bentley.TerrainModel.DTMFeatureEnumerator* enumerator, global::DTMFeatureType type);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void excludeFeature(Bentley.TerrainModel.DTMFeatureEnumerator* enumerator, global::DTMFeatureType type);

  /// <summary>
  /// The triangle cap is an int with no managed check, so zero or a negative value passes
  /// unchanged.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void setMaxTriangles(Bentley.TerrainModel.DTMMeshEnumerator* enumerator, int value);

  /// <summary>
  /// Returns the native global DTMFeatureType, which a managed caller casts back to the type its
  /// own API exposes.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe global::DTMFeatureType getDtmFeatureType(Bentley.TerrainModel.DTMFeatureInfo* info);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe long getDtmFeatureId(Bentley.TerrainModel.DTMFeatureInfo* info);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe long getDtmUserTag(Bentley.TerrainModel.DTMFeatureInfo* info);

  /// <summary>
  /// Unlike getDtmFeatureId, returns a pointer to the id rather than the value. A caller
  /// dereferences it while the feature still exists, before deleteFeature.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe long* utorMdlBcdtmFeatureGetId(BcDTMFeature* feature);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe long utorMdlBcdtmFeatureGetUserTag(BcDTMFeature* feature);

  /// <summary>
  /// Unlike the enum that getDtmFeatureType returns, gives the feature type as a plain int, so a
  /// caller has to cast it.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int utorMdlBcdtmFeatureGetType(BcDTMFeature* feature);

  /// <summary>
  /// The count it returns bounds the index passed to utorMdlBcdtmDrapedLineGetPoint.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int utorMdlBcdtmDrapedLineGetNumPoints(BcDTMDrapedLine* drapedLine);

  /// <summary>
  /// The count it returns bounds the index passed to utorMdlBcdtmMeshGetPoint.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int utorMdlBcdtmMeshGetPointCount(BcDTMMesh* mesh);

  /// <summary>
  /// The count it returns bounds the index passed to utorMdlBcdtmMeshGetFace.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int utorMdlBcdtmMeshGetFaceCount(BcDTMMesh* mesh);

  // Natives the other halves of the partial classes call (written with them; names are plain).

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.TerrainModel.DTMFeatureEnumerator* createFeatureEnumerator(BcDTM* dtm);

  /// <summary>
  /// Returns a raw mesh enumerator pointer, the type that setMaxTriangles and
  /// createMeshEnumeratorImpl take.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.TerrainModel.DTMMeshEnumerator* createMeshEnumerator(BcDTM* dtm);

  /// <summary>
  /// Takes no arguments; its result is the first argument that release expects.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe ReleaseMarshaller* getReleaseMarshaller();

  /// <summary>
  /// Takes the same IRefCounted pointer type as release and returns nothing.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void addRef(IRefCounted* refCounted);

  /// <summary>
  /// Builds on an enumerator from createFeatureEnumerator. moveNextFeature and
  /// resetFeatureEnumeratorImpl then take the returned impl pointer.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMFeatureEnumeratorImpl* createFeatureEnumeratorImpl(Bentley.TerrainModel.DTMFeatureEnumerator* enumerator);

  /// <summary>
  /// Each step returns a DTMFeatureInfo pointer, the type read by getDtmFeatureType,
  /// getDtmFeatureId, getDtmUserTag and the feature point functions.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe Bentley.TerrainModel.DTMFeatureInfo* moveNextFeature(DTMFeatureEnumeratorImpl* impl);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void resetFeatureEnumeratorImpl(DTMFeatureEnumeratorImpl* impl);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMMeshEnumeratorImpl* createMeshEnumeratorImpl(Bentley.TerrainModel.DTMMeshEnumerator* enumerator);

  /// <summary>
  /// Unlike moveNextFeature, returns an untyped IntPtr, so the caller must cast it before reading
  /// through it.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe IntPtr moveNextMesh(DTMMeshEnumeratorImpl* impl);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void resetMeshEnumeratorImpl(DTMMeshEnumeratorImpl* impl);

  /// <summary>
  /// The results come back through three out pointers. A caller passes the addresses of a DPoint3d,
  /// a double and an int, and reads them after the call.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int utorMdlBcdtmDrapedLineGetPoint(BcDTMDrapedLine* drapedLine, int index, DPoint3d* point, double* distanceAlong, int* code);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int utorMdlBcdtmMeshGetPoint(BcDTMMesh* mesh, int index, DPoint3d* point);

  /// <summary>
  /// indices receives the face's vertex indices, but the declaration fixes no length. The buffer
  /// behind it must be large enough for every index the native side writes.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int utorMdlBcdtmMeshGetFace(BcDTMMesh* mesh, int index, int* indices);

  /// <summary>
  /// Feature, draped line and mesh each have their own delete here, so a pointer must go to the
  /// function for its own type and must not be used afterward.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void deleteFeature(BcDTMFeature* feature);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void deleteDrapedLine(BcDTMDrapedLine* drapedLine);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void deleteMesh(BcDTMMesh* mesh);

  /// <summary>
  /// Returns a raw BcDTM pointer that no managed object tracks until a wrapper takes it.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe BcDTM* createDtm(int initialPointSize, int incrementalPointSize);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe ulong getMemoryUsed(BcDTM* dtm);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe BcDTM* cloneDtm(BcDTM* dtm);

  /// <summary>
  /// The point goes in by value. The draped point and its code come back through the two pointers,
  /// which must address writable locals.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt drapePoint(BcDTM* dtm, DPoint3d point, DPoint3d* drapedPoint, int* drapedCode);

  /// <summary>
  /// Nothing checks numPoints against the buffer, so it must not exceed the DPoint3d values that
  /// points addresses; for example, a pinned DPoint3d[4] passes 4.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe BcDTMDrapedLine* drapeLinearPoints(BcDTM* dtm, DPoint3d* points, int numPoints);

  /// <summary>
  /// Returns a one-byte bool. viewMap goes by pointer and testPoint by value, and pointOnDtm
  /// receives the result point.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  [return: MarshalAs(UnmanagedType.U1)]
  internal static extern unsafe bool getProjectedPointOnDtm(BcDTM* dtm, DPoint3d* pointOnDtm, DMap4d* viewMap, DPoint3d testPoint);

  /// <summary>
  /// The five out pointers line up with the Calculated, Elevation, Depth, Area and Volume
  /// properties of PondCalculation. A bool* needs no MarshalAs because the native side writes the
  /// one-byte C# bool directly.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt calculatePond(BcDTM* dtm, double x, double y, double falseLowDepth, bool* calculated, double* elevation, double* depth, double* area, double* volume, DynamicFeaturesBrowsingDelegate pondFeatureBrowser, object oArg);

  /// <summary>
  /// fencePoints and numFencePoints form one array-and-count pair that nothing checks here.
  /// maxFeatures and featureType go by value.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt browseDynamicFeatures(BcDTM* dtm, DPoint3d* fencePoints, int numFencePoints, int maxFeatures, DTMDynamicFeatureType featureType, DynamicFeaturesBrowsingDelegate browser, object oArg);

  /// <summary>
  /// traceMaximumAscent and traceMaximumDescent share one signature and differ only in name.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt traceMaximumAscent(BcDTM* dtm, double minDepth, DPoint3d startPoint, DynamicFeaturesBrowsingDelegate browser, object oArg);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt traceMaximumDescent(BcDTM* dtm, double minDepth, DPoint3d startPoint, DynamicFeaturesBrowsingDelegate browser, object oArg);

  /// <summary>
  /// A C# char* addresses UTF-16 characters. A fixed statement on a string yields its characters
  /// followed by a terminating null, which a native wide-string reader needs.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe BcDTM* createDtmFromGeopakTinFile(char* fileName);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe BcDTM* createDtmFromGeopakDatFile(char* fileName);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe BcDTM* createDtmFromXyzFile(char* fileName);

  /// <summary>
  /// Takes the file name in the same null-terminated UTF-16 char* form as the createDtmFrom calls.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt saveAsGeopakTinFile(BcDTM* dtm, char* fileName);

  /// <summary>
  /// The transform goes by pointer, so the DTransform3d must stay pinned or on the stack for the
  /// duration of the call.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt transformDtm(BcDTM* dtm, DTransform3d* transform);

  /// <summary>
  /// The IntPtr it returns is the table argument of addSideSlopeRadial, calculateSideSlopes and
  /// deleteSideSlopeTable.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe IntPtr createSideSlopeTable(int direction, int cornerOption, int strokeCornerOption, double cornerStroke, double pointTolerance, long startCode, long endCode);

  /// <summary>
  /// Besides the table, each radial takes its own surface DTM pointer, plus a point, options,
  /// slopes and a value passed by value.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt addSideSlopeRadial(IntPtr table, int kind, DPoint3d point, int radialOption, int cutFillOption, BcDTM* surface, double cutSlope, double fillSlope, double value);

  /// <summary>
  /// Unlike browseFeatures, this browser is a Func&lt;IntPtr, object, bool&gt; with an object as
  /// its second parameter, and oArg is passed alongside it.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt calculateSideSlopes(IntPtr table, Func<IntPtr, object, bool> resultBrowser, object oArg);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void deleteSideSlopeTable(IntPtr table);

  /// <summary>
  /// The new DTM comes back through a BcDTM**, so a caller passes the address of a BcDTM* local.
  /// The result is a plain int.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int createPond(DPoint3d* points, int numPoints, double sideSlope, double freeBoard, int designMethod, int target, double targetElevation, double targetVolume, BcDTM** dtm);

  // Hands each feature of the type to the browser as a new native feature info (the managed wrapper deletes it).
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt browseFeatures(BcDTM* dtm, global::DTMFeatureType featureType, int maxFeatures, Func<IntPtr, bool> browser);

  /// <summary>
  /// The points reach the browser as managed DPoint3d arrays, so the delegate works with DPoint3d[]
  /// rather than raw pointers.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt browsePoints(BcDTM* dtm, int selection, int maxPoints, Func<DPoint3d[], bool> browser);

  /// <summary>
  /// Uses the same Func&lt;DPoint3d[], bool&gt; shape as browsePoints.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt transformPoints(BcDTM* dtm, Func<DPoint3d[], bool> transformer);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt deleteFeaturesByType(BcDTM* dtm, global::DTMFeatureType featureType);

  /// <summary>
  /// other, elevation and the polygon array-and-count pair go in. Cut and fill come back through
  /// two double pointers.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DTMStatusInt calculateVolume(BcDTM* dtm, BcDTM* other, double elevation, DPoint3d* polygon, int numPolygonPoints, double* cut, double* fill);

  /// <summary>
  /// Call this first, then pass a buffer of that size to getDtmFeaturePoints. For a count of 5, pin
  /// a DPoint3d[5] and pass it with 5.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int getDtmFeaturePointCount(Bentley.TerrainModel.DTMFeatureInfo* info);

  /// <summary>
  /// Nothing here checks count against the buffer behind points, so it must not exceed that
  /// buffer's length.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
  [SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void getDtmFeaturePoints(Bentley.TerrainModel.DTMFeatureInfo* info, DPoint3d* points, int count);
}
