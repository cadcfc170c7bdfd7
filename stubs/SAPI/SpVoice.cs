// Stand-in for the Windows speech COM voice (ProgId "sapi.spvoice"): VB's CreateObject finds this
// class by its ProgId. There is no speech engine here: Speak writes the phrase to standard output.
using System;
using System.Runtime.InteropServices;

namespace SAPI
{
    [ProgId("sapi.spvoice")]
    public class SpVoice
    {
        /// <summary>Speaks the text (synchronously, as with no flags); returns the stream number 1.</summary>
        public int Speak(string text, int flags = 0)
        {
            Console.WriteLine("Speak: " + text);
            Console.Out.Flush();
            return 1;
        }
    }
}
