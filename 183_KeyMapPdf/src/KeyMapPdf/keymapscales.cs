/*
 * Three scale slots, each created up front so loading can assign Value.
 */
namespace KeyMapPdf
{
    class KeyMapScales
    {
        public KeyMapScale Small = new KeyMapScale();
        public KeyMapScale Medium = new KeyMapScale();
        public KeyMapScale Large = new KeyMapScale();
    }
}
