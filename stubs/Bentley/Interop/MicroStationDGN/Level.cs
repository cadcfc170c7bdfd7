// Stand-in for the host's COM level (Bentley.Interop.MicroStationDGN.Level): a level of the stand-in's design file.
namespace Bentley.Interop.MicroStationDGN
{
    public interface Level
    {
        string Name { get; }

        /// <summary>The level's number in its file.</summary>
        int ID { get; }

        string Description { get; }

        /// <summary>Whether an element of the model is on the level.</summary>
        bool IsInUseWithinModel(ModelReference Model);

        /// <summary>The level's own display (off hides it in every view) and freeze.</summary>
        bool IsDisplayed { get; set; }
        bool IsFrozen { get; set; }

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
