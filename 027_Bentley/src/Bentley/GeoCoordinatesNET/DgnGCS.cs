/*
 * Wraps a native DgnGCS pointer for managed callers. The constructor passes the peer to the base
 * class and keeps a typed copy. Each member forwards that pointer and its arguments to a native
 * entry point and returns the native result unchanged. Overloads that take a managed DgnModelRef
 * unwrap it with GetNative before forwarding.
 */
namespace Bentley.GeoCoordinatesNET {
  using System;

  public partial class DgnGCS : BaseGCS {
    private unsafe Bentley.GeoCoordinates.DgnGCS* m_dgnGCSPeer; 

    /// <summary>
    /// If anything in the try block throws, the base object built from the same peer is disposed
    /// before the exception leaves the constructor, so no half-built wrapper is left holding it.
    /// </summary>
    public unsafe DgnGCS(IntPtr peer) : base(peer) {
      bool success = false;
      try { 
        m_dgnGCSPeer = (Bentley.GeoCoordinates.DgnGCS *) peer.ToPointer();
        success = true;
      }
      finally {
        if (!success)
            base.Dispose(true);
      }
    }

    public static unsafe DgnGCS FromModel(Bentley.DgnPlatformNET.DgnModelRef modelReference, bool primaryCoordSys) {
      IntPtr peer = modelReference.GetNative();
      return FromModel((Bentley.DgnPlatform.DgnModelRef *) peer.ToPointer(), primaryCoordSys); 
    }

    public unsafe int ToModel(Bentley.DgnPlatformNET.DgnModelRef modelReference, bool primaryCoordSys, bool writeToFile, bool reprojectData, bool showProblems) {
      IntPtr peer = modelReference.GetNative();
      return ToModel((Bentley.DgnPlatform.DgnModelRef *) peer.ToPointer(), primaryCoordSys, writeToFile, reprojectData, showProblems); 
    }

    public unsafe int ToModel(Bentley.DgnPlatform.DgnModelRef* modelRef, bool primaryCoordSys, bool writeToFile, bool reprojectData, bool showProblems) {
      Int32 result;
      result = global::Module1.hv(m_dgnGCSPeer, modelRef, primaryCoordSys, writeToFile, reprojectData, showProblems);
      // KeepAlive keeps this wrapper reachable until the native call returns, so the garbage
      // collector cannot collect it, or run any cleanup tied to it, while m_dgnGCSPeer is still in
      // use.
      System.GC.KeepAlive(this);
      return result;
    }

    public unsafe double PaperScale {
      get {
        Double result;
        result = global::Module1.hx(m_dgnGCSPeer);
        System.GC.KeepAlive(this);
        return result;
      }
    }

    public unsafe int SetPaperScale(double value, Bentley.DgnPlatformNET.DgnModelRef modelReference) {
      IntPtr peer = modelReference.GetNative();
      Int32 result;
      result = global::Module1.hy(m_dgnGCSPeer, value, (Bentley.DgnPlatform.DgnModelRef *) peer.ToPointer());
      System.GC.KeepAlive(this);
      return result;
    }
  }
}
