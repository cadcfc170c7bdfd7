// The natives of this mixed-mode assembly that the graphic drawer, the element scanner, the element holder, the button
// event and the point definitions call, declared without bodies (the host's native model, session and element-descriptor
// functions are not in the tree).
using System.Runtime.CompilerServices;
using System.Security;

namespace Bentley.RalmeNo.Dgn
{
    /// <summary>
    /// Every member is extern with MethodImplOptions.Unmanaged, so its body is native code of this
    /// assembly. PreserveSig hands back the return value exactly as declared, and
    /// SuppressUnmanagedCodeSecurity skips the runtime's unmanaged-code permission stack walk on
    /// each call.
    /// </summary>
    internal static unsafe class DgnNativeMethods
    {
        /// <summary>
        /// Maps a model reference pointer to a DgnModel pointer. The result is a raw pointer, which
        /// the garbage collector neither tracks nor keeps alive.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern Bentley.DgnPlatform.DgnModel* GetDgnModelP(Bentley.DgnPlatform.DgnModelRef* modelRef);

        /// <summary>
        /// Returns the ModelInfo pointer that the two ratio reads below take as their only
        /// argument.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern Bentley.DgnPlatform.ModelInfo* GetModelInfo(Bentley.DgnPlatform.DgnModelRef* modelRef);

        /// <summary>
        /// GetUorPerMeter and GetUorPerMaster each read one double from the ModelInfo passed. Pass
        /// them the pointer that GetModelInfo returned for the same model reference.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern double GetUorPerMeter(Bentley.DgnPlatform.ModelInfo* modelInfo);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern double GetUorPerMaster(Bentley.DgnPlatform.ModelInfo* modelInfo);

        /// <summary>
        /// Takes an element, a parent descriptor and a model reference, and returns a new
        /// descriptor pointer. That pointer has the same type that ReleaseElementDescr and
        /// ToRefCounted take.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern Bentley.DgnPlatform.MSElementDescr* AllocateElementDescr(Bentley.DgnPlatform.MSElement* element, Bentley.DgnPlatform.MSElementDescr* parent, Bentley.DgnPlatform.DgnModelRef* modelRef);

        /// <summary>
        /// Returns an untyped pointer, and SwitchToModel takes such a pointer as its first
        /// argument. Keep the value from this call to pass there.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern void* GetSessionManager();

        /// <summary>
        /// Takes the session manager pointer first and the target DgnModel pointer second.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern void SwitchToModel(void* sessionManager, Bentley.DgnPlatform.DgnModel* model);
    }

    /// <summary>
    /// New and Delete take sizes as ulong, unlike Malloc below, whose sizes are int. Keep each pair
    /// of calls within one class so the size types match.
    /// </summary>
    internal static unsafe class NativeMethods
    {
        /// <summary>
        /// Delete takes the block together with a size. A caller therefore has to keep the size it
        /// gave New for that block.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern void* New(ulong size);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern void Delete(void* block, ulong size);

        /// <summary>
        /// Takes no arguments and returns nothing, so its effect is only on native state.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern void Init();

        /// <summary>
        /// Returns the active DgnModel pointer; GetViewport takes such a pointer together with an
        /// int view index.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern Bentley.DgnPlatform.DgnModel* GetActiveDgnModel();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern Bentley.DgnPlatform.Viewport* GetViewport(Bentley.DgnPlatform.DgnModel* model, int viewIndex);

        /// <summary>
        /// Takes a descriptor pointer of the kind AllocateElementDescr and the graphic drawer's
        /// Draw methods return.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern void ReleaseElementDescr(Bentley.DgnPlatform.MSElementDescr* descr);

        /// <summary>
        /// Turns a descriptor pointer into an untyped pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern void* ToRefCounted(Bentley.DgnPlatform.MSElementDescr* descr);

        /// <summary>
        /// Returns the marshaller that SafeRelease takes first. MstnSprite fetches it in its
        /// constructor only for an owned sprite.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern Bentley.ReleaseMarshaller* GetReleaseMarshaller();

        /// <summary>
        /// Takes the marshaller and a ref-counted native object to release.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern void SafeRelease(Bentley.ReleaseMarshaller* marshaller, Bentley.IRefCounted* native);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern void DestroyXAttributeCrcList(Bentley.XAttributeCrcListBase* list);

        /// <summary>
        /// ConstructPointDefinition takes a block pointer and returns a PointDefinition pointer.
        /// DestroyPointDefinition and AssignPointDefinition take the same type, and the target
        /// comes before the source in AssignPointDefinition.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern Bentley.DgnPlatform.CIF.PointDefinition* ConstructPointDefinition(Bentley.DgnPlatform.CIF.PointDefinition* block);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern void DestroyPointDefinition(Bentley.DgnPlatform.CIF.PointDefinition* definition);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern void AssignPointDefinition(Bentley.DgnPlatform.CIF.PointDefinition* target, Bentley.DgnPlatform.CIF.PointDefinition* source);
    }

    /// <summary>
    /// Allocation pair whose sizes are int. deallocate is given the block and its size, as Delete
    /// is.
    /// </summary>
    internal static unsafe class Malloc
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern void* allocate(int size);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern void deallocate(void* block, int size);
    }

    /// <summary>
    /// Returns the host as an untyped pointer that the caller has to cast.
    /// </summary>
    internal static unsafe class NativeCP
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern void* GetHostP();
    }

    /// <summary>
    /// Reads and writes single values of the ElemDisplayParams pointed to, as get_/set_ pairs.
    /// Color is a uint, transparency a double and priority an int.
    /// </summary>
    internal static unsafe class NativeBentleyDgnPlatformNetElementsElemDisplayParams
    {
        /// <summary>
        /// Reports a bool read from the same ElemDisplayParams that get_ElemColorRGB and
        /// set_ElemColorRGB use.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern bool get_UseElemColorRGB(Bentley.DgnPlatform.ElemDisplayParams* p);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern uint get_ElemColorRGB(Bentley.DgnPlatform.ElemDisplayParams* p);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern void set_ElemColorRGB(Bentley.DgnPlatform.ElemDisplayParams* p, uint value);

        /// <summary>
        /// get_Transparency and set_Transparency read and write a double.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern double get_Transparency(Bentley.DgnPlatform.ElemDisplayParams* p);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern void set_Transparency(Bentley.DgnPlatform.ElemDisplayParams* p, double value);

        /// <summary>
        /// get_Priority and set_Priority read and write an int.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern int get_Priority(Bentley.DgnPlatform.ElemDisplayParams* p);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern void set_Priority(Bentley.DgnPlatform.ElemDisplayParams* p, int value);
    }

    /// <summary>
    /// Two natives that take the IViewOutput pointer type that Module1.arv returns.
    /// </summary>
    internal static unsafe class NativeBentleyDgnPlatformNetQvIViewOutputMethods
    {
        /// <summary>
        /// Takes a bool that switches Z testing on or off for the output.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern void EnableZTesting(Bentley.DgnPlatform.IViewOutput* output, bool yesNo);

        /// <summary>
        /// Returns the output's view as an untyped pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern void* GetQvView(Bentley.DgnPlatform.IViewOutput* output);
    }
}
