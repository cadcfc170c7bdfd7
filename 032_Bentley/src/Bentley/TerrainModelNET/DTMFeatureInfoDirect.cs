/*
 * Exposes one feature record, meaning its type, id and user tag, by reading each value from an
 * owned native feature-info object on every property access. It deletes that object, size 16, when
 * disposed or finalized.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

#pragma warning disable CS1591

namespace Bentley.TerrainModelNET
{
internal unsafe partial class DTMFeatureInfoDirect: DTMFeatureInfo, IDisposable
{
Bentley.TerrainModel.DTMFeatureInfo* m_impl;
void DisposeNative() {Module1.delete (m_impl, 16); GC.KeepAlive(this);}
void FinalizeNative() {Module1.delete (m_impl, 16); GC.KeepAlive(this);}
public override DTMFeatureType DtmFeatureType { get {var r = Module1.getDtmFeatureType (m_impl); GC.KeepAlive(this); return (DTMFeatureType)r;} }
/// <summary>
/// The raw native id is wrapped in a new DTMFeatureId on every read.
/// </summary>
public override DTMFeatureId DtmFeatureId { get {var r = new DTMFeatureId(Module1.getDtmFeatureId (m_impl)); var _tmp_r = r; GC.KeepAlive(this); return _tmp_r;} }
public override long DtmUserTag { get {var r = Module1.getDtmUserTag (m_impl); GC.KeepAlive(this); return r;} }
[HandleProcessCorruptedStateExceptions]
protected virtual void Dispose ([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
    if (disposing)
        {
        Module1.delete (m_impl, 16); GC.KeepAlive(this);
        }
    else
        FinalizeNative();
    }
public void Dispose ()
    {
    Dispose (true);
    GC.SuppressFinalize(this);
    }
}
}
