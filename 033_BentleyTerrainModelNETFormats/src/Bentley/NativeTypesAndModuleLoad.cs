/*
 * Declares fixed-size opaque value types that mirror native records, so managed code can hold and
 * pass typed pointers to memory it never reads field by field. A few of them carry a static
 * Release that passes its pointer on to a Module1 function. The file also defines the exceptions
 * raised when the mixed-mode module fails to load, and a single process-wide stack of cleanup
 * handlers. Handlers go in through AddHandler and run from SingletonDomainUnload, which the
 * singleton hooks up when it is built. Both methods take the same private lock.
 */
using System;
using System.Runtime;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Permissions;
using System.Runtime.Serialization;
using System.Threading;

namespace Bentley {
  /// <summary>
  /// Size in StructLayout sets the whole struct's byte count. The one private field only fills its
  /// start and the rest is padding, so sizeof and pointer arithmetic step by the declared Size,
  /// here 4 bytes. Every struct in this file follows this pattern with its own Size.
  /// </summary>
  [StructLayout(LayoutKind.Sequential, Size=4)]
  [NativeCppClass]
  internal struct NativeWord4 {
    private int storage;
  }
  /// <summary>
  /// Size 24 with a single double field: sizeof gives 24, room for three 8-byte doubles, though
  /// only the first 8 bytes are named.
  /// </summary>
  [StructLayout(LayoutKind.Sequential, Size=24)]
  [NativeCppClass]
  internal struct DPoint3d {
    private double storage;
  }
  [StructLayout(LayoutKind.Sequential, Size=8)]
  [NativeCppClass]
  internal struct NativeValue8A {
    private long storage;
  }
  [StructLayout(LayoutKind.Sequential, Size=8)]
  [NativeCppClass]
  internal struct NativeValue8B {
    private long storage;
  }
  [StructLayout(LayoutKind.Sequential, Size=8)]
  [NativeCppClass]
  internal struct NativeValue8C {
    private long storage;
  }
  [StructLayout(LayoutKind.Sequential, Size=8)]
  [NativeCppClass]
  internal struct NativeValue8D {
    private long storage;
  }
  [StructLayout(LayoutKind.Sequential, Size=8)]
  [NativeCppClass]
  internal struct NativeValue8E {
    private long storage;
  }
  [StructLayout(LayoutKind.Sequential, Size=8)]
  [NativeCppClass]
  internal struct NativeValue8F {
    private long storage;
  }
  [StructLayout(LayoutKind.Sequential, Size=8)]
  [NativeCppClass]
  internal struct NativeValue8G {
    private long storage;
  }
  [StructLayout(LayoutKind.Sequential, Size=8)]
  [NativeCppClass]
  internal struct NativeValue8H {
    private long storage;
  }
  [StructLayout(LayoutKind.Sequential, Size=8)]
  [NativeCppClass]
  internal struct NativeValue8I {
    private long storage;
  }
  [StructLayout(LayoutKind.Sequential, Size=8)]
  [NativeCppClass]
  internal struct NativeValue8J {
    private long storage;
  }
  [StructLayout(LayoutKind.Sequential, Size=8)]
  [NativeCppClass]
  internal struct NativeValue8K {
    private long storage;
  }
  /// <summary>
  /// Release hands the handle back to native cleanup; it must be called once only, on a handle
  /// native code produced.
  /// </summary>
  [StructLayout(LayoutKind.Sequential, Size=8)]
  [NativeCppClass]
  internal unsafe struct NativeHandle {
    private long storage;
    /// <summary>
    /// Release takes a pointer rather than a value, so the native call works on the caller's memory
    /// in place. A struct has no finalizer, so nothing calls Release automatically.
    /// </summary>
    [SpecialName]
    public static void Release(NativeHandle* handle) {
      Module1.ReleaseNativeHandle(handle);
    }
  }
  [StructLayout(LayoutKind.Sequential, Size=8)]
  [NativeCppClass]
  internal struct NativeValue8L {
    private long storage;
  }
  [StructLayout(LayoutKind.Sequential, Size=8)]
  [NativeCppClass]
  internal struct WString {
    private long storage;
  }
}

namespace Bentley.Bstdcxx {
  [StructLayout(LayoutKind.Sequential, Size=24)]
  [NativeCppClass]
  internal struct NativeBuffer24A {
    private long storage;
  }
  [StructLayout(LayoutKind.Sequential, Size=24)]
  [NativeCppClass]
  internal struct NativeBuffer24B {
    private long storage;
  }
  [StructLayout(LayoutKind.Sequential, Size=24)]
  [NativeCppClass]
  internal struct NativeBuffer24C {
    private long storage;
  }
  [StructLayout(LayoutKind.Sequential, Size=24)]
  [NativeCppClass]
  internal struct NativeBuffer24D {
    private long storage;
  }
  [StructLayout(LayoutKind.Sequential, Size=24)]
  [NativeCppClass]
  internal struct NativeBuffer24E {
    private long storage;
  }
  /// <summary>
  /// Release frees the buffer through native code; the managed side never frees its memory itself.
  /// </summary>
  [StructLayout(LayoutKind.Sequential, Size=24)]
  [NativeCppClass]
  internal unsafe struct NativeBuffer24F {
    private long storage;
    [SpecialName]
    public static void Release(NativeBuffer24F* buffer) {
      Module1.ReleaseNativeBuffer(buffer);
    }
  }
}

namespace Bentley.GeoCoordinates {
  /// <summary>
  /// Public, unlike the other layouts here, and marked not CLS-compliant. getGCS and getGCS3 return
  /// pointers to this 208-byte type, which the Formats classes pass to the managed BaseGCS wrapper
  /// as an IntPtr instead of reading it.
  /// </summary>
  [StructLayout(LayoutKind.Sequential, Size=208)]
  [NativeCppClass]
  [CLSCompliant(false)]
  public struct BaseGCS {
    private long storage;
  }
  [StructLayout(LayoutKind.Sequential, Size=16)]
  [NativeCppClass]
  [CLSCompliant(false)]
  public struct BaseGCSListFindByName {
    private long storage;
  }
}

namespace CrtImplementationDetails {
  /// <summary>
  /// Raised when the mixed-mode module fails to load.
  /// </summary>
  [Serializable]
  internal class ModuleLoadException : Exception {
    public const string Nested = "A nested exception occurred after the primary exception that caused the C++ module to fail to load.\n";
    /// <summary>
    /// The runtime calls this constructor when a serialized instance is read back, which a
    /// [Serializable] exception needs for a round trip.
    /// </summary>
    protected ModuleLoadException(SerializationInfo info, StreamingContext context): base(info, context)
    {
    }
    public ModuleLoadException(string message, Exception innerException): base(message, innerException)
    {
    }
    public ModuleLoadException(string message): base(message)
    {
    }
  }
  /// <summary>
  /// Carries a second exception raised while the first load failure was being handled, so neither
  /// is lost.
  /// </summary>
  [Serializable]
  internal class ModuleLoadExceptionHandlerException : ModuleLoadException {
    /// <summary>
    /// Placeholders: {0} is the runtime type, {1} the Message, {2} the InnerException text (the
    /// primary failure) and {3} the NestedException text.
    /// </summary>
    private const string formatString = "\n{0}: {1}\n--- Start of primary exception ---\n{2}\n--- End of primary exception ---\n\n--- Start of nested exception ---\n{3}\n--- End of nested exception ---\n";
    private Exception nestedException;
    protected ModuleLoadExceptionHandlerException(SerializationInfo info, StreamingContext context): base(info, context)
    {
      // Restores the nested exception saved by GetObjectData under the same key; the two key
      // strings must stay identical.
      NestedException = (Exception)info.GetValue("NestedException", typeof(Exception));
    }
    /// <summary>
    /// Takes both failures at once: innerException goes to the base as the primary and
    /// nestedException goes to the property. Either may be null, and ToString then prints an empty
    /// section.
    /// </summary>
    public ModuleLoadExceptionHandlerException(string message, Exception innerException, Exception nestedException): base(message, innerException)
    {
      NestedException = nestedException;
    }
    public Exception NestedException
    {
      get
      {
        return nestedException;
      }
      set
      {
        nestedException = value;
      }
    }
    /// <summary>
    /// Example: Message "load failed", no inner exception and a nested exception X give the type
    /// name with "load failed", then an empty primary section, then X.ToString() between the nested
    /// markers.
    /// </summary>
    public override string ToString()
    {
      string innerExceptionString;
      string nestedExceptionString;
      if (InnerException != null)
      {
        innerExceptionString = InnerException.ToString();
      }
      else
      {
        innerExceptionString = string.Empty;
      }
      if (NestedException != null)
      {
        nestedExceptionString = NestedException.ToString();
      }
      else
      {
        nestedExceptionString = string.Empty;
      }
      // Any missing message, inner or nested text is written as empty, so the format never shows
      // null.
      return string.Format(formatString, GetType(), (Message != null) ? (Message) : (string.Empty), (innerExceptionString != null) ? (innerExceptionString) : (string.Empty), (nestedExceptionString != null) ? (nestedExceptionString) : (string.Empty));
    }
    [SecurityCritical]
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      // The base call stores the standard exception fields first. The nested one is added with
      // declared type Exception, so a null value is still stored and reads back as null.
      base.GetObjectData(info, context);
      info.AddValue("NestedException", NestedException, typeof(Exception));
    }
  }
  /// <summary>
  /// A stack of cleanup handlers run when the domain unloads or the process exits, latest
  /// registered first.
  /// </summary>
  internal class ModuleUninitializer : Stack {
    /// <summary>
    /// Shared by AddHandler and SingletonDomainUnload, so another thread cannot push a handler
    /// while the stack is being enumerated, which would make the Stack enumerator throw.
    /// </summary>
    private static object @lock;
    /// <summary>
    /// The one instance: the constructor is private and only the static constructor calls it.
    /// </summary>
    internal static ModuleUninitializer _ModuleUninitializer;
    /// <summary>
    /// Pushing the same delegate twice keeps both entries, and it then runs twice. Nothing here
    /// pops handlers, so each one stays for every later unload or exit event.
    /// </summary>
    [SecuritySafeCritical]
    internal void AddHandler(EventHandler handler)
    {
      bool lockTaken = false;
      // The constrained region and the ref lockTaken pattern ensure the lock is released even if
      // an asynchronous exception arrives between taking it and entering the try.
      RuntimeHelpers.PrepareConstrainedRegions();
      try {
        RuntimeHelpers.PrepareConstrainedRegions();
        {
          Monitor.Enter(@lock, ref lockTaken);
          // The handler is prepared now so it can run at unload time without JIT work that might
          // fail.
          RuntimeHelpers.PrepareDelegate(handler);
          Push(handler);
        }
      }
      finally
      {
        // Exit only when Enter really took the lock, since Monitor.Exit on a lock the thread does
        // not hold throws SynchronizationLockException.
        if (lockTaken)
        {
          Monitor.Exit(@lock);
        }
      }
    }
    [SecurityCritical]
    static ModuleUninitializer()
    {
      // The lock is created before the singleton subscribes its unload handler, so the lock that
      // handler enters already exists when it can first run.
      @lock = new object();
      _ModuleUninitializer = new ModuleUninitializer();
    }
    [SecuritySafeCritical]
    private ModuleUninitializer()
    {
      // Hooked to both events so cleanup runs whether the domain unloads or the process ends.
      EventHandler handler = SingletonDomainUnload;
      AppDomain.CurrentDomain.DomainUnload += handler;
      AppDomain.CurrentDomain.ProcessExit += handler;
    }
    [PrePrepareMethod, SecurityCritical]
    private void SingletonDomainUnload(object source, EventArgs arguments)
    {
      bool lockTaken = false;
      RuntimeHelpers.PrepareConstrainedRegions();
      try {
        RuntimeHelpers.PrepareConstrainedRegions();
        {
          Monitor.Enter(@lock, ref lockTaken);
          // Enumerating a Stack goes from the last pushed item to the first, so later handlers run
          // before earlier ones.
          foreach (EventHandler handler in this)
          {
            // Handlers stay in the stack after running. If one throws, the rest are skipped, the
            // finally still releases the lock, and the exception leaves the event handler.
            handler(source, arguments);
          }
        }
      }
      finally
      {
        if (lockTaken)
        {
          Monitor.Exit(@lock);
        }
      }
    }
  }
  [StructLayout(LayoutKind.Sequential, Size=8)]
  [NativeCppClass]
  internal struct LanguageSupport {
    private long storage;
  }
}

[StructLayout(LayoutKind.Sequential, Size=8)]
[NativeCppClass]
internal unsafe struct NativeRecord8A {
  private long storage;
  /// <summary>
  /// Frees the native feature callback handle; call it once per record.
  /// </summary>
  [SpecialName]
  public static void Release(NativeRecord8A* record) {
    Module1.FreeFeatureCallbackHandle(record);
  }
}
[StructLayout(LayoutKind.Sequential, Size=8)]
[NativeCppClass]
internal unsafe struct NativeRecord8B {
  private long storage;
  /// <summary>
  /// Frees the native importer callback handle; call it once per record.
  /// </summary>
  [SpecialName]
  public static void Release(NativeRecord8B* record) {
    Module1.FreeImporterCallbackHandle(record);
  }
}
/// <summary>
/// Size 16 fits two 8-byte pointers, the two members of the Windows EXCEPTION_POINTERS record in a
/// 64-bit process.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size=16)]
[NativeCppClass]
internal unsafe struct _EXCEPTION_POINTERS {
  private long storage;
}
[StructLayout(LayoutKind.Sequential, Size=28)]
[NativeCppClass]
internal unsafe struct NativeRecord28A {
  private int storage;
}
[StructLayout(LayoutKind.Sequential, Size=28)]
[NativeCppClass]
internal unsafe struct NativeRecord28B {
  private int storage;
}
[StructLayout(LayoutKind.Sequential, Size=20)]
[NativeCppClass]
internal unsafe struct NativeRecord20 {
  private int storage;
}
[StructLayout(LayoutKind.Sequential, Size=12)]
[NativeCppClass]
internal unsafe struct NativeRecord12 {
  private int storage;
}
[StructLayout(LayoutKind.Sequential, Size=38)]
[NativeCppClass]
internal unsafe struct NativeRecord38 {
  private long storage;
}
[StructLayout(LayoutKind.Sequential, Size=36)]
[NativeCppClass]
internal unsafe struct NativeRecord36 {
  private long storage;
}
/// <summary>
/// This type and the four after it carry the names of the C++ runtime's exception and
/// type-information records. They are declared by size alone, so pointers to them can be typed
/// without any fields being read.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size=36)]
[NativeCppClass]
internal unsafe struct _s__CatchableType {
  private int storage;
}
[StructLayout(LayoutKind.Sequential, Size=36)]
[NativeCppClass]
internal unsafe struct _s__RTTIBaseClassDescriptor {
  private int storage;
}
[StructLayout(LayoutKind.Sequential, Size=20)]
[NativeCppClass]
internal unsafe struct _s__RTTIClassHierarchyDescriptor {
  private int storage;
}
[StructLayout(LayoutKind.Sequential, Size=36)]
[NativeCppClass]
internal unsafe struct _s__RTTICompleteObjectLocator2 {
  private int storage;
}
[StructLayout(LayoutKind.Sequential, Size=28)]
[NativeCppClass]
internal unsafe struct _s__ThrowInfo {
  private int storage;
}

[StructLayout(LayoutKind.Sequential, Size=39)]
[NativeCppClass]
internal unsafe struct NativeRecord39 {
  private long storage;
}
[StructLayout(LayoutKind.Sequential, Size=8)]
[NativeCppClass]
internal unsafe struct NativeRecord8C {
  private long storage;
}
[StructLayout(LayoutKind.Sequential, Size=64)]
[NativeCppClass]
internal unsafe struct EHExceptionRecord {
  private long storage;
}
[StructLayout(LayoutKind.Sequential, Size=8)]
[NativeCppClass]
internal unsafe struct ICLRRuntimeHost {
  private long storage;
}
[StructLayout(LayoutKind.Sequential, Size=8)]
[NativeCppClass]
internal unsafe struct ICorRuntimeHost {
  private long storage;
}
[StructLayout(LayoutKind.Sequential, Size=8)]
[NativeCppClass]
internal unsafe struct IUnknown {
  private long storage;
}
/// <summary>
/// A GUID is 16 bytes. UnsafeValueType tells the runtime the type holds a buffer that can overrun,
/// so stack copies of it get overrun checks.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size=16)]
[NativeCppClass]
[UnsafeValueType]
internal unsafe struct _GUID {
  private int storage;
}
[StructLayout(LayoutKind.Sequential, Size=16)]
[NativeCppClass]
[UnsafeValueType]
internal unsafe struct __s_GUID {
  private int storage;
}

[StructLayout(LayoutKind.Sequential, Size=47)]
[NativeCppClass]
internal unsafe struct NativeRecord47 {
  private long storage;
}

[StructLayout(LayoutKind.Sequential, Size=80)]
[NativeCppClass]
internal unsafe struct NativeRecord80 {
  private long storage;
}

[StructLayout(LayoutKind.Sequential, Size=78)]
[NativeCppClass]
internal unsafe struct NativeRecord78 {
  private long storage;
}
[StructLayout(LayoutKind.Sequential, Size=59)]
[NativeCppClass]
internal unsafe struct NativeRecord59 {
  private long storage;
}
[StructLayout(LayoutKind.Sequential, Size=57)]
[NativeCppClass]
internal unsafe struct NativeRecord57 {
  private long storage;
}
[StructLayout(LayoutKind.Sequential, Size=72)]
[NativeCppClass]
internal unsafe struct NativeRecord72 {
  private long storage;
}
[StructLayout(LayoutKind.Sequential, Size=69)]
[NativeCppClass]
internal unsafe struct NativeRecord69 {
  private long storage;
}
