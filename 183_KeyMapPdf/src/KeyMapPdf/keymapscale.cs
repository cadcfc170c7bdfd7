/*
 * Holds one integer scale value read from the settings.
 */
namespace KeyMapPdf
{
    class KeyMapScale
    {
        public int Value;
    }
}
