/*
 * Lets managed code step through native collections of alignments, named boundaries, end condition
 * exceptions, curve widenings, superelevation transitions, superelevations and superelevation
 * sections. Each wrapper holds a typed native adaptor pointer in m_col. Its Reset and MoveNext
 * methods forward to the shared native cursor functions after casting that pointer to
 * ObjectCollectionBase. A null pointer makes Reset do nothing and MoveNext return false, so
 * iteration over an absent collection simply ends. Dispose follows the standard dispose pattern:
 * the public overload runs the release step and then suppresses finalization.
 */
using System;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.SDK
{
internal abstract partial class AlignmentCollectionWrapper : IDisposable
{
/// <summary>
/// Native adaptor this wrapper walks. It may be null, and the methods below treat null as an empty
/// collection.
/// </summary>
unsafe Bentley.Cif.SDK.AlignmentAdaptor* m_col;

/// <summary>
/// Rewinds the native cursor through cpp_Reset. That function takes the base collection type, so
/// the typed pointer is cast first.
/// </summary>
internal unsafe void Reset()
    {
    // Reads the field once, so the null check and the native call see the same pointer.
    Bentley.Cif.SDK.AlignmentAdaptor* pThis = m_col;

    if (pThis != null)
        Module1.cpp_Reset((Bentley.Cif.SDK.ObjectCollectionBase*)pThis);

    // Keeps this wrapper reachable until the native call has returned, so the garbage collector
    // cannot reclaim it while its pointer is still in use.
    GC.KeepAlive (this);
    }
/// <summary>
/// Advances the native cursor and returns true while an item is available. The result is marshaled
/// as a one-byte bool.
/// </summary>
[return: MarshalAs (UnmanagedType.U1)]
internal unsafe bool MoveNext()
    {
    Bentley.Cif.SDK.AlignmentAdaptor* pThis = m_col;

    if (pThis != null)
        {
        bool __unmanaged_retVal = Module1.cpp_MoveNext((Bentley.Cif.SDK.ObjectCollectionBase*)pThis);
        GC.KeepAlive (this);
        return __unmanaged_retVal;
        }

    // With no adaptor, reports the end at once, so a loop driven by MoveNext runs zero times.
    GC.KeepAlive (this);
    return false;
    }

// Implement IDisposable
protected virtual void Dispose ([MarshalAs (UnmanagedType.U1)] bool disposing)
    {
    // Only the explicit Dispose path calls ReleaseCollection. A call with false does nothing here.
    if (disposing)
        ReleaseCollection();
    }

public void Dispose()
    {
    Dispose (true);
    // Runs after the release, so that a finalizer, if one is defined, does not act on this object
    // again.
    GC.SuppressFinalize (this);
    }
}

internal abstract partial class NamedBoundaryCollectionWrapper : IDisposable
{
/// <summary>
/// Same cursor and dispose pattern as the alignment wrapper, over a native named boundary adaptor.
/// </summary>
unsafe Bentley.Cif.SDK.NamedBoundaryAdaptor* m_col;

internal unsafe void Reset()
    {
    Bentley.Cif.SDK.NamedBoundaryAdaptor* pThis = m_col;

    if (pThis != null)
        Module1.cpp_Reset((Bentley.Cif.SDK.ObjectCollectionBase*)pThis);

    GC.KeepAlive (this);
    }
[return: MarshalAs (UnmanagedType.U1)]
internal unsafe bool MoveNext()
    {
    Bentley.Cif.SDK.NamedBoundaryAdaptor* pThis = m_col;

    if (pThis != null)
        {
        bool __unmanaged_retVal = Module1.cpp_MoveNext((Bentley.Cif.SDK.ObjectCollectionBase*)pThis);
        GC.KeepAlive (this);
        return __unmanaged_retVal;
        }

    // A null adaptor ends iteration immediately.
    GC.KeepAlive (this);
    return false;
    }

// Implement IDisposable
protected virtual void Dispose ([MarshalAs (UnmanagedType.U1)] bool disposing)
    {
    if (disposing)
        ReleaseCollection();
    }

public void Dispose()
    {
    Dispose (true);
    GC.SuppressFinalize (this);
    }
}

internal abstract partial class EndConditionCollectionWrapper : IDisposable
{
/// <summary>
/// Same pattern as above, over a native end condition exception adaptor.
/// </summary>
unsafe Bentley.Cif.SDK.EndConditionExceptionAdaptor* m_col;

internal unsafe void Reset()
    {
    Bentley.Cif.SDK.EndConditionExceptionAdaptor* pThis = m_col;

    if (pThis != null)
        Module1.cpp_Reset((Bentley.Cif.SDK.ObjectCollectionBase*)pThis);

    GC.KeepAlive (this);
    }
[return: MarshalAs (UnmanagedType.U1)]
internal unsafe bool MoveNext()
    {
    Bentley.Cif.SDK.EndConditionExceptionAdaptor* pThis = m_col;

    if (pThis != null)
        {
        bool __unmanaged_retVal = Module1.cpp_MoveNext((Bentley.Cif.SDK.ObjectCollectionBase*)pThis);
        GC.KeepAlive (this);
        return __unmanaged_retVal;
        }

    // A null adaptor ends iteration immediately.
    GC.KeepAlive (this);
    return false;
    }

// Implement IDisposable
protected virtual void Dispose ([MarshalAs (UnmanagedType.U1)] bool disposing)
    {
    if (disposing)
        ReleaseCollection();
    }

public void Dispose()
    {
    Dispose (true);
    GC.SuppressFinalize (this);
    }
}

internal abstract partial class CurveWideningCollectionWrapper : IDisposable
{
/// <summary>
/// Same pattern as above, over a native curve widening adaptor.
/// </summary>
unsafe Bentley.Cif.SDK.CurveWideningAdaptor* m_col;

internal unsafe void Reset()
    {
    Bentley.Cif.SDK.CurveWideningAdaptor* pThis = m_col;

    if (pThis != null)
        Module1.cpp_Reset((Bentley.Cif.SDK.ObjectCollectionBase*)pThis);

    GC.KeepAlive (this);
    }
[return: MarshalAs (UnmanagedType.U1)]
internal unsafe bool MoveNext()
    {
    Bentley.Cif.SDK.CurveWideningAdaptor* pThis = m_col;

    if (pThis != null)
        {
        bool __unmanaged_retVal = Module1.cpp_MoveNext((Bentley.Cif.SDK.ObjectCollectionBase*)pThis);
        GC.KeepAlive (this);
        return __unmanaged_retVal;
        }

    // A null adaptor ends iteration immediately.
    GC.KeepAlive (this);
    return false;
    }

// Implement IDisposable
protected virtual void Dispose ([MarshalAs (UnmanagedType.U1)] bool disposing)
    {
    if (disposing)
        ReleaseCollection();
    }

public void Dispose()
    {
    Dispose (true);
    GC.SuppressFinalize (this);
    }
}

internal abstract partial class SuperElevationTransitionCollectionWrapper : IDisposable
{
/// <summary>
/// Same pattern as above, over a native superelevation transition adaptor.
/// </summary>
unsafe Bentley.Cif.SDK.SuperElevationTransitionAdaptor* m_col;

internal unsafe void Reset()
    {
    Bentley.Cif.SDK.SuperElevationTransitionAdaptor* pThis = m_col;

    if (pThis != null)
        Module1.cpp_Reset((Bentley.Cif.SDK.ObjectCollectionBase*)pThis);

    GC.KeepAlive (this);
    }
[return: MarshalAs (UnmanagedType.U1)]
internal unsafe bool MoveNext()
    {
    Bentley.Cif.SDK.SuperElevationTransitionAdaptor* pThis = m_col;

    if (pThis != null)
        {
        bool __unmanaged_retVal = Module1.cpp_MoveNext((Bentley.Cif.SDK.ObjectCollectionBase*)pThis);
        GC.KeepAlive (this);
        return __unmanaged_retVal;
        }

    // A null adaptor ends iteration immediately.
    GC.KeepAlive (this);
    return false;
    }

// Implement IDisposable
protected virtual void Dispose ([MarshalAs (UnmanagedType.U1)] bool disposing)
    {
    if (disposing)
        ReleaseCollection();
    }

public void Dispose()
    {
    Dispose (true);
    GC.SuppressFinalize (this);
    }
}

internal abstract partial class SuperElevationCollectionWrapper : IDisposable
{
/// <summary>
/// Same pattern as above, over a native superelevation adaptor.
/// </summary>
unsafe Bentley.Cif.SDK.SuperElevationAdaptor* m_col;

internal unsafe void Reset()
    {
    Bentley.Cif.SDK.SuperElevationAdaptor* pThis = m_col;

    if (pThis != null)
        Module1.cpp_Reset((Bentley.Cif.SDK.ObjectCollectionBase*)pThis);

    GC.KeepAlive (this);
    }
[return: MarshalAs (UnmanagedType.U1)]
internal unsafe bool MoveNext()
    {
    Bentley.Cif.SDK.SuperElevationAdaptor* pThis = m_col;

    if (pThis != null)
        {
        bool __unmanaged_retVal = Module1.cpp_MoveNext((Bentley.Cif.SDK.ObjectCollectionBase*)pThis);
        GC.KeepAlive (this);
        return __unmanaged_retVal;
        }

    // A null adaptor ends iteration immediately.
    GC.KeepAlive (this);
    return false;
    }

// Implement IDisposable
protected virtual void Dispose ([MarshalAs (UnmanagedType.U1)] bool disposing)
    {
    if (disposing)
        ReleaseCollection();
    }

public void Dispose()
    {
    Dispose (true);
    GC.SuppressFinalize (this);
    }
}

internal abstract partial class SuperElevationSectionCollectionWrapper : IDisposable
{
/// <summary>
/// Same pattern as above, over a native superelevation section adaptor.
/// </summary>
unsafe Bentley.Cif.SDK.SuperElevationSectionAdaptor* m_col;

internal unsafe void Reset()
    {
    Bentley.Cif.SDK.SuperElevationSectionAdaptor* pThis = m_col;

    if (pThis != null)
        Module1.cpp_Reset((Bentley.Cif.SDK.ObjectCollectionBase*)pThis);

    GC.KeepAlive (this);
    }
[return: MarshalAs (UnmanagedType.U1)]
internal unsafe bool MoveNext()
    {
    Bentley.Cif.SDK.SuperElevationSectionAdaptor* pThis = m_col;

    if (pThis != null)
        {
        bool __unmanaged_retVal = Module1.cpp_MoveNext((Bentley.Cif.SDK.ObjectCollectionBase*)pThis);
        GC.KeepAlive (this);
        return __unmanaged_retVal;
        }

    // A null adaptor ends iteration immediately.
    GC.KeepAlive (this);
    return false;
    }

// Implement IDisposable
protected virtual void Dispose ([MarshalAs (UnmanagedType.U1)] bool disposing)
    {
    if (disposing)
        ReleaseCollection();
    }

public void Dispose()
    {
    Dispose (true);
    GC.SuppressFinalize (this);
    }
}
}
