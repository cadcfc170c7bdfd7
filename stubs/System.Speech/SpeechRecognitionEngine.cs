// Stand-in for System.Speech.Recognition.SpeechRecognitionEngine (Windows speech recognition):
// the forms only create one; there is no recognizer here, so it has no members.
using System;

namespace System.Speech.Recognition
{
    public class SpeechRecognitionEngine : IDisposable
    {
        public void Dispose()
        {
        }
    }
}
