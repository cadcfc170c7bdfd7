// Part of the stand-in for Autodesk.Civil.Runtime.CorridorState: one error a subassembly recorded (the host
// lists them in its event viewer; the runner in stubs/acad prints them).
namespace Autodesk.Civil.Runtime
{
    public sealed class CorridorErrorRecord
    {
        internal CorridorErrorRecord(CorridorError error, CorridorErrorLevel level, string message, string source)
        {
            Error = error; Level = level; Message = message ?? ""; Source = source ?? "";
        }

        public CorridorError Error { get; }
        public CorridorErrorLevel Level { get; }
        public string Message { get; }
        public string Source { get; }
    }
}
