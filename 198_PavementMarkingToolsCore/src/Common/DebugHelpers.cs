/*
 * Declares callback signatures for reporting a named elapsed time and writing message lines.
 */
#pragma warning disable RCS1037 // Remove trailing white-space.

using System;

namespace Common
{
    public delegate void LogElapsedTimeDelegate (string name, TimeSpan elapsed);

    public delegate void WriteLineDelegate (string message);
}
