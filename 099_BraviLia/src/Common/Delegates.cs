/*
 * Callback signatures for writing log text, reporting a named elapsed time, and passing a rotation
 * angle.
 */
using Bentley.RalmeNo.GeometryModel.SDK;

namespace Common
{
    public delegate void WriteLineDelegate(string message);
    public delegate void LogElapsedTimeDelegate(string name, System.TimeSpan elapsed);
    public delegate void RotationAngleSelected(double angle);
}
