// Stand-in for the host's COM level (Bentley.Interop.MicroStationDGN.Level): a level of the stand-in's design file.
namespace Bentley.Interop.MicroStationDGN
{
    public interface Level
    {
        string Name { get; }

        string Description { get; }

        /// <summary>Whether the level's elements plot.</summary>
        bool Plot { get; set; }

        /// <summary>Whether the level shows in the view (the COM property IsDisplayedInView, by view).</summary>
        bool get_IsDisplayedInView(View View);

        void set_IsDisplayedInView(View View, bool Value);

        /// <summary>Whether an element of its file is on the level.</summary>
        bool IsInUse { get; }

        /// <summary>Whether the level shows in the view, all display settings taken together.</summary>
        bool get_IsEffectivelyDisplayedInView(View View);
    }
}
