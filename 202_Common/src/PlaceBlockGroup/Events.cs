/*
 * Declares delegate types for alignment selection, single messages and named elapsed-time reports.
 */
using System;

namespace PlaceBlockGroup
{
    public delegate void AlignmentSelected(Bentley.RalmeNo.GeometryModel.SDK.Alignment x);
}

namespace Common
{
    public delegate void WriteLineDelegate(string message);

    public delegate void LogElapsedTimeDelegate(string name, TimeSpan elapsed);
}
