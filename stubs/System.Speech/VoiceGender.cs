// Stand-in for System.Speech.Synthesis.VoiceGender (Windows speech synthesis).
namespace System.Speech.Synthesis
{
    public enum VoiceGender
    {
        NotSet,
        Male,
        Female,
        Neutral
    }
}
