/*
 * Wraps native station-format settings, a stationing formatter and a velocity formatter so managed
 * code can own native objects allocated through Module1. Each class keeps one raw native pointer,
 * fills it in its constructor or holds it from elsewhere, hands it to native calls, and frees it
 * on Dispose. After Dispose the pointer is null, so callers must not use members that dereference
 * it once the object is disposed.
 */
using System;


namespace Bentley.RalmeNo.GeometryModel.SDK
{
public partial class StationFormatSettings : Bentley.RalmeNo.Formatting.IStationFormatSettings, System.IDisposable
{
    /// <summary>
    /// Owned native block; DeleteNative frees it, and it stays null afterwards so a second Dispose
    /// does nothing.
    /// </summary>
    private unsafe global::Bentley.Cif.Formatting.StationFormatSettings*    m_stationFormatSettingsP;

private unsafe
void                DeleteNative
    (
    )
    {
    global::Bentley.Cif.Formatting.StationFormatSettings*  settingsP = m_stationFormatSettingsP;
    // The null check makes repeated calls harmless: the first call frees and clears the pointer,
    // later calls skip the delete.
    if (settingsP != null)
        {
        Module1.delete((void*)settingsP, 40ul);
        m_stationFormatSettingsP = null;
        }

    // Keeps this object reachable until the native work above has finished.
    System.GC.KeepAlive (this);
    }

    /// <summary>
    /// Returns the raw pointer without taking ownership; it becomes null once DeleteNative has run.
    /// </summary>
    internal unsafe global::Bentley.Cif.Formatting.StationFormatSettings* GetNativeP()                { return m_stationFormatSettingsP; }

public unsafe
double      DefaultUnitsToMeters
    {get
    {
    // Reads the double stored at the start of the native block, and the setter writes the same
    // slot, so both need a live, non-null pointer.
    return *(double*)m_stationFormatSettingsP;
    }

    set    { *(double*)m_stationFormatSettingsP = value; }
    }

[System.Security.SecurityCritical]
public virtual unsafe nint GetNative()
    {
    // Exposes the same pointer as GetNativeP, wrapped in an IntPtr for callers outside unsafe
    // code.
    return new System.IntPtr((void*)m_stationFormatSettingsP);
    }

protected virtual
void            Dispose
(
bool            disposing
)
    {
    // Native memory is freed only on an explicit Dispose; with disposing false nothing happens
    // here.
    if ((disposing))
        {
        DeleteNative();
        }
    }

/// <summary>
///  Performs application-defined tasks associated with freeing, releasing, or
///  resetting unmanaged resources. 
/// </summary>
public void                Dispose()
    {
    Dispose (true);
    System.GC.SuppressFinalize (this);
    }
    }
public partial class StationingFormatter : System.IDisposable
{
    /// <summary>
    /// Native formatter owned by this object and released by DestroyInstance.
    /// </summary>
    private unsafe global::Bentley.Cif.GeometryModel.SDK.StationingFormatter*  m_nativeFormatterP;
    private Alignment    m_alignment;

    public unsafe
StationingFormatter
    (
     Alignment alignment
    )
    {
    global::Bentley.Cif.GeometryModel.SDK.StationingFormatter*             tmp_retval;

    bool                        constructed = false;
        {
        global::Bentley.Cif.GeometryModel.SDK.StationingFormatter*  allocated;

        // The same size, 8, is used here and in every matching delete of this type.
        allocated = (global::Bentley.Cif.GeometryModel.SDK.StationingFormatter*)Module1.@new(8ul);
        try
            {
            if (allocated != null)
                {
                // The allocation and the alignment's native pointer are passed to Module1.bsq, and
                // its result becomes the stored pointer.
                tmp_retval = Module1.bsq(allocated, alignment.GetNativeP());
                constructed = true;
                }
            else
                {
                tmp_retval = null;
                constructed = true;
                }

            }
        finally
            {
            // If bsq throws, constructed stays false and the raw allocation is freed here, so
            // nothing leaks; a null allocation leaves the pointer null with no delete.
            if (!constructed)
                {
                Module1.delete((void*)allocated, 8ul);
                }

            }

        }

    // Stored only after construction succeeded, so a throwing constructor never leaves a
    // half-built pointer in the field.
    m_nativeFormatterP = tmp_retval;
    System.GC.KeepAlive (this);
    }
    public unsafe
StationingFormatter
    (
    )
    {
    global::Bentley.Cif.GeometryModel.SDK.StationingFormatter*             tmp_retval;

    bool                        constructed = false;
        {
        global::Bentley.Cif.GeometryModel.SDK.StationingFormatter*  allocated;

        allocated = (global::Bentley.Cif.GeometryModel.SDK.StationingFormatter*)Module1.@new(8ul);
        try
            {
            if (allocated != null)
                {
                // Same steps as the alignment constructor, but Module1.bsq receives only the
                // allocation.
                tmp_retval = Module1.bsq(allocated);
                constructed = true;
                }
            else
                {
                tmp_retval = null;
                constructed = true;
                }

            }
        finally
            {
            if (!constructed)
                {
                Module1.delete((void*)allocated, 8ul);
                }

            }

        }

    m_nativeFormatterP = tmp_retval;
    System.GC.KeepAlive (this);
    }

private unsafe
void                DestroyInstance
    (
    )
    {
    global::Bentley.Cif.GeometryModel.SDK.StationingFormatter*  formatterP = m_nativeFormatterP;
    if (formatterP != null)
        {
        // Module1.bso runs on the block before its memory is deleted, and the field is cleared so
        // a later call skips both steps.
        Module1.bso((OpaqueBlock46*)formatterP);
        Module1.delete((void*)formatterP, 8ul);
        m_nativeFormatterP = null;
        }

    System.GC.KeepAlive (this);
    }

[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public unsafe
bool                IsStationEquation
    (
     double  value
    )
    {
    bool tmp_retval;

    // Passes the station value to Module1.bys on the native formatter and returns its result,
    // which is marshalled as a one-byte boolean.
    tmp_retval = Module1.bys(m_nativeFormatterP, value);
    System.GC.KeepAlive (this);
    return tmp_retval;
    }

protected virtual
void            Dispose
(
bool            disposing
)
    {
    // As in StationFormatSettings, native cleanup happens only when disposing is true.
    if ((disposing))
        {
        DestroyInstance();
        }
    }

/// <summary>
///  Performs application-defined tasks associated with freeing, releasing, or
///  resetting unmanaged resources. 
/// </summary>
public void                Dispose()
    {
    Dispose (true);
    System.GC.SuppressFinalize (this);
    }
    }
    public partial class VelocityFormatter : System.IDisposable
{
    private unsafe global::Bentley.Cif.GeometryModel.SDK.VelocityFormatter*    m_nativeP;

    public unsafe
VelocityFormatter
    (
    )
    {
    global::Bentley.Cif.GeometryModel.SDK.VelocityFormatter*               tmp_retval;

    bool                        constructed = false;
        {
        global::Bentley.Cif.GeometryModel.SDK.VelocityFormatter*    allocated;

        // Allocates 1 byte and frees that same size in the finally block if Module1.cck throws.
        allocated = (global::Bentley.Cif.GeometryModel.SDK.VelocityFormatter*)Module1.@new(1ul);
        try
            {
            if (allocated != null)
                {
                tmp_retval = Module1.cck(allocated);
                constructed = true;
                }
            else
                {
                tmp_retval = null;
                constructed = true;
                }

            }
        finally
            {
            if (!constructed)
                {
                Module1.delete((void*)allocated, 1ul);
                }

            }

        }

    m_nativeP = tmp_retval;
    System.GC.KeepAlive (this);
    }

private
void                ReleaseNative
    (
    )
    {
    DestroyInstance();
    }

[System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
protected virtual
void            Dispose
(
bool            disposing
)
    {
    // Both branches call DestroyInstance, so cleanup happens whether or not disposing is true.
    if ((disposing))
        {
        DestroyInstance();
        }
    else
        {
        DestroyInstance();
        }
    }

/// <summary>
///  Performs application-defined tasks associated with freeing, releasing, or
///  resetting unmanaged resources. 
/// </summary>
public void                Dispose()
    {
    // Frees native memory first, then tells the runtime not to finalize this object.
    Dispose (true);
    System.GC.SuppressFinalize (this);
    }
    }
}
