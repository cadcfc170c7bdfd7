// Stand-in for System.Speech.Synthesis.SpeechSynthesizer (Windows speech synthesis): there is no
// speech engine here, so the phrase is written to standard output with the voice chosen.
using System;

namespace System.Speech.Synthesis
{
    public class SpeechSynthesizer : IDisposable
    {
        VoiceGender gender = VoiceGender.NotSet;

        public void SelectVoiceByHints(VoiceGender gender)
        {
            this.gender = gender;
        }

        public void Speak(string textToSpeak)
        {
            Console.WriteLine("Speak (" + gender + " voice): " + textToSpeak);
            Console.Out.Flush();
        }

        public void Dispose()
        {
        }
    }
}
