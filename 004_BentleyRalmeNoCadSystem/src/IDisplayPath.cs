/*
 * Exposes a display path as an indexed sequence of object keys sized by Count, along with its root
 * key, a cursor element with its index and type, transient-model and active-model flags, and a
 * native pointer.
 */
using System;
using Bentley.RalmeNo.Objects;
using Bentley.DgnPlatformNET.Elements;

namespace Bentley.RalmeNo.CadSystem
{
    public interface IDisplayPath : IObjectKeyHolder
    {
        ObjectKey ObjectKey { get; }
        int CursorElementIndex { get; }
        Element CursorElement { get; }
        int Count { get; }
        ObjectKey GetObjectKeyByIndex(int index);
        ElementType CursorElementType { get; }
        ObjectKey GetRoot();
        bool InTransientModel { get; }
        bool InActiveModel { get; }                                           
        IntPtr Native { get; }
    }
}
