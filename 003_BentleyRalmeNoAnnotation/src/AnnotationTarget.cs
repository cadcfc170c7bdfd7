using System;
using System.Collections.Generic;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

using Bentley.DgnPlatformNET.Elements;

namespace Bentley.RalmeNo.Annotation
{
  /// <summary>
  /// Managed AnnotationTargetFinder.
  /// </summary>
  public class ManagedAnnotationTargetFinder : IAnnotationTargetFinder
  {
    /// <summary>
    /// Holds the pointer exactly as passed in; this class never allocates or frees it.
    /// </summary>
    private unsafe Bentley.Cif.Annotation.IAnnotationTargetFinder* m_native;
    /// <summary>
    /// Get the native wrapper.
    /// </summary>
    /// <returns>Native AnnotationTargetFinder.</returns>
    internal unsafe Bentley.Cif.Annotation.IAnnotationTargetFinder* GetNative()
    {
      return m_native;
    }

    /// <summary>
    /// Constructor that takes native AnnotationTargetFinder pointer
    /// </summary>
    internal unsafe ManagedAnnotationTargetFinder(Bentley.Cif.Annotation.IAnnotationTargetFinder* native)
    {
      m_native = native;
    }
  }

  /// <summary>
  /// Provides an implementation of IAnnotationTargetProvider that wraps an IAnnotationTargetProvider.
  /// </summary>
  public class AnnotationTargetProviderWrapper : IAnnotationTargetProvider
  {
    /// <summary>
    /// Wraps an existing native provider; this class never allocates or frees the pointer it holds.
    /// </summary>
    private unsafe Bentley.Cif.Annotation.IAnnotationTargetProvider* m_native;

    internal unsafe AnnotationTargetProviderWrapper(Bentley.Cif.Annotation.IAnnotationTargetProvider* native)
    {
      m_native = native;
    }

    /// <summary>
    /// Get the native wrapper.
    /// </summary>
    /// <returns>Native AnnotationTargetProvider.</returns>
    internal unsafe Bentley.Cif.Annotation.IAnnotationTargetProvider* GetNative()
    {
      return m_native;
    }
  }

  /// <summary>
  /// Provides an implementation of IAnnotationTargetProvider.
  /// </summary>
  public abstract class AnnotationTargetProvider : IAnnotationTargetProvider, IDisposable
  {
    private unsafe Bentley.Cif.Annotation.IAnnotationTargetProvider* m_native;

    #region Abstract functions for implementation

    /// <summary>
    /// This function gets the tags that should be assigned to ITargets given the target element. These
    /// tags may be used to quickly locate a candidate list of ITargets created by this provider.
    /// </summary>
    /// <returns>
    /// The list of tags.
    /// </returns>
    public abstract List<string> GetTags();

    /// <summary>
    /// Gets the providerName
    /// </summary>
    /// <returns>
    /// The providerName.
    /// </returns>
    public abstract string GetProviderName();

    /// <summary>
    /// Gets an 'instance' of an ITatrget associated with/within the target Element. The ITarget is responsible
    /// for parsing the target element and preparing the target provider-specific objects that are needed for
    /// subsequent calls to MoveTarget and AdjustSelectedTargetOffset.
    /// </summary>
    /// <param name="targetElement">
    /// The Element containing the target.
    /// </param>
    /// <param name="targetFinder">
    /// Contains information about the view, point and aperture of target finding operation.
    /// </param>
    /// <returns>
    /// An IAnnotationTargetInstance identifying the ITarget instance and element location in dwgSpace.
    /// </returns>
    public abstract int GetTargetElement
    (
        ref Element              targetElement,
        IAnnotationTargetFinder targetFinder
    );

    #endregion

    #region public function

    private unsafe void ReleaseNative()
    {
      m_native = null;
    }

    private unsafe void FinalizeNative()
    {
      m_native = null;
    }

    /// <summary>
    /// Get the native wrapper.
    /// </summary>
    /// <returns>Native AnnotationTargetProvider</returns>
    internal unsafe Bentley.Cif.Annotation.IAnnotationTargetProvider* GetNative()
    {
      return m_native;
    }
    #endregion

    #region constructor and desctructor

    /// <summary>
    /// Constructor that do not provide any input
    /// </summary>
    public unsafe AnnotationTargetProvider()
    {
      m_native = null;
      // Unlike AnnotationProvider, the native counterpart is created eagerly in the constructor,
      // as a 24-byte block cast to NativeAnnotationTargetProvider.
      NativeAnnotationTargetProvider* native = (NativeAnnotationTargetProvider*)NativeMethods.Allocate(24);
      try
      {
        // The managed instance is passed to the native constructor so native code can call back
        // into it. If allocation returned null, m_native stays null and GetNative returns null for
        // the life of this object.
        m_native = native != null ? (Bentley.Cif.Annotation.IAnnotationTargetProvider*)NativeMethods.ConstructAnnotationTargetProvider(native, this) : null;
      }
      catch
      {
        // If the native constructor throws, the block is freed before the exception propagates, so
        // a failed construction leaves no allocation behind.
        NativeMethods.Free(native, 24);
        throw;
      }
      // Keeps this instance reachable until the native constructor that received it has returned.
      GC.KeepAlive(this);
    }

    /// <summary>
    /// Releases unmanaged and - optionally - managed resources.
    /// </summary>
    /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
    [HandleProcessCorruptedStateExceptions]
    protected virtual unsafe void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
      // Both branches only drop the pointer; after disposal GetNative returns null.
      if (disposing)
      {
        m_native = null;
      }
      else
      {
        m_native = null;
      }
    }

    /// <summary>
    /// Releases all resources used by this <see cref="T:Bentley.RalmeNo.Annotation.AnnotationTargetProvider"/>.
    /// </summary>
    public void Dispose()
    {
      Dispose(true);
      // Disposal has already run, so the finalizer is not needed.
      GC.SuppressFinalize(this);
    }
    #endregion
  }
}
