// Stand-in for the host's COM level object: a level of the stand-in's design file.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class LevelObject : Level
    {
        internal LevelObject(LevelData data)
        {
            Data = data;
        }

        internal LevelData Data { get; }

        public string Name
        {
            get { return Data.Name; }
        }

        /// <summary>The level's description (the stand-in keeps none: empty).</summary>
        public string Description
        {
            get { return string.Empty; }
        }

        public bool get_IsDisplayedInView(View View)
        {
            return LevelDisplay.IsDisplayed(Data, View.Index);
        }

        public void set_IsDisplayedInView(View View, bool Value)
        {
            LevelDisplay.SetDisplayed(Data, View.Index, Value);
        }
    }
}
