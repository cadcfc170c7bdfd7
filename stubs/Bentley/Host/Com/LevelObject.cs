// Stand-in for the host's COM level object: a level of the stand-in's design file.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class LevelObject : Level, global::MicroStationDGN.Level
    {
        private readonly DesignData design;

        /// <summary>A level of the design file (the active file when none is given).</summary>
        internal LevelObject(LevelData data, DesignData design = null)
        {
            Data = data;
            this.design = design;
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

        public int ID
        {
            get { return Data.Id; }
        }

        public bool IsInUseWithinModel(ModelReference Model)
        {
            return Model.Data != null && System.Linq.Enumerable.Any(Model.Data.Elements, e => string.Equals(e.Level, Data.Name, System.StringComparison.OrdinalIgnoreCase));
        }

        public bool IsDisplayed
        {
            get { return LevelDefinition.Of(Data).Displayed; }
            set { LevelDefinition.Of(Data).Displayed = value; }
        }

        public bool IsFrozen
        {
            get { return LevelDefinition.Of(Data).Frozen; }
            set { LevelDefinition.Of(Data).Frozen = value; }
        }

        public bool Plot
        {
            get { return LevelDefinition.Of(Data).Plot; }
            set { LevelDefinition.Of(Data).Plot = value; }
        }

        public bool get_IsDisplayedInView(View View)
        {
            return LevelDisplay.IsDisplayed(Data, View.Index);
        }

        public void set_IsDisplayedInView(View View, bool Value)
        {
            LevelDisplay.SetDisplayed(Data, View.Index, Value);
        }

        public bool IsInUse
        {
            get
            {
                DesignData file = design ?? HostRuntime.ActiveDesign;
                return file != null && System.Linq.Enumerable.Contains(file.UsedLevels(), Data);
            }
        }

        /// <summary>Shown in the view, displayed and not frozen.</summary>
        public bool get_IsEffectivelyDisplayedInView(View View)
        {
            return get_IsDisplayedInView(View) && IsDisplayed && !IsFrozen;
        }
    }
}
