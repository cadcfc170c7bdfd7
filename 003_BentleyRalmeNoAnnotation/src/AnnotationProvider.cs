using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

using Bentley.RalmeNo.Objects.Data;

using Bentley.DgnPlatformNET;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Annotation
{
  /// <summary>
  /// Representing an AnnotationProvider object that can collect a bunch of enablers and create context objects.
  /// Only one provider is allowed for a given schema.
  /// </summary>
  public abstract class AnnotationProvider
  {
    private string m_schemaName;
    private unsafe Bentley.Cif.Annotation.AnnotationProvider* m_native;

    /// <summary>
    /// Get enablers.
    /// </summary>
    /// <param name="enablers">Enabler list, to which enablers added in subclass.</param>
    /// <returns>None.</returns>
    public abstract void _CollectEnablers(ref List<AnnotationEnabler> enablers);

    /// <summary>
    /// Get the native wrapper.
    /// </summary>
    /// <returns>Native Annotation Provider</returns>
    internal unsafe Bentley.Cif.Annotation.AnnotationProvider* GetNative()
    {
      // The native counterpart is built lazily on the first call and reused afterwards, unless
      // SetNative replaces it.
      if (m_native == null)
      {
        NativeAnnotationProvider* native = (NativeAnnotationProvider*)NativeMethods.New(32);
        try
        {
          // This instance is handed to the native constructor so native code can call back into
          // it. A null allocation leaves m_native null, so the next call tries again.
          m_native = native != null ? (Bentley.Cif.Annotation.AnnotationProvider*)NativeMethods.ConstructAnnotationProvider(native, this) : null;
        }
        catch
        {
          // If the native constructor throws, the 32-byte block is released before rethrowing, so
          // no half-built native object is kept.
          NativeMethods.Delete(native, 32);
          throw;
        }
      }
      GC.KeepAlive(this);
      return m_native;
    }

    internal unsafe void SetNative(Bentley.Cif.Annotation.AnnotationProvider* native)
    {
      m_native = native;
    }

    /// <summary>
    /// Optional to override. Called after registered.
    /// </summary>
    public virtual void _OnRegistered()
    {
    }

    /// <summary>
    /// Optional to override. Called after unregistered.
    /// </summary>
    public virtual void _OnUnregistered()
    {
    }

    /// <summary>
    /// Constructor that provide the schema name
    /// </summary>
    /// <param name="schemaName">The schema name of the annotation provider and its related enablers.</param>
    public unsafe AnnotationProvider(string schemaName)
    {
      m_schemaName = schemaName;
      m_native = null;
    }

    /// <summary>
    /// Get the ECSchema associated with this provider.
    /// </summary>
    /// <returns>
    /// The ECSchema for this provider.
    /// </returns>
    public unsafe IECSchema GetSchema()
    {
      Bentley.ECN.ECSchema* nativeECSchema = NativeMethods.GetSchema(m_native);
      // Keeps this provider reachable until the native schema lookup has returned.
      GC.KeepAlive(this);
      return ECObjectConverter.Convert(nativeECSchema);
    }
  }
}
