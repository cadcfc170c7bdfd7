using System;

namespace SignsCommon 
{
     /// <summary>
     /// Callback signatures for reporting timings and writing messages.
     /// </summary>
     public delegate void LogElapsedTimeDelegate(string name, TimeSpan elapsed);
     public delegate void WriteLineDelegate(string message);
}
