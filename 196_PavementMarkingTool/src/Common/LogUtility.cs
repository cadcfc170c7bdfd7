/*
 * Delegate signatures for reporting a named step's elapsed time and writing one message line.
 */
using System;

namespace Common
{
    public delegate void LogElapsedTimeDelegate(string name, TimeSpan elapsed);

    public delegate void WriteLineDelegate(string message);
}
