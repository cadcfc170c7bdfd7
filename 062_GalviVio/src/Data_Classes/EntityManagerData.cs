/*
 * Holds one entity's entity-manager attributes as a flat set of strings. Numeric-looking values
 * such as BlockScale, Cycles, Duration and QuantityFactor are kept as text, so any parsing falls
 * to the caller. QuantityTakeoffObjectData creates one of these for each takeoff object.
 */
namespace GalviVio.Data_Classes {
    public class EntityManagerData {
        public EntityManagerData() {
            this.AlignmentName = "";
            // ApplicationName is the only field with a non-empty default; every other field starts
            // as an empty string.
            this.ApplicationName = "AutoCAD";
            this.Block = "";
            this.BlockLibrary = "";
            this.BlockScale = "";
            this.CategoryPath = "";
            this.ComputeMethod = "";
            this.ComputeMethodType = "";
            this.Description = "";
            this.BarrierWidth = "";
            this.ConstructionPhase = "";
            this.Cycles = "";
            this.Duration = "";
            this.Frequency = "";
            this.DesignNotes = "";
            this.Function = "";
            this.LengthRestriction = "";
            this.Layer = "";
            this.PayItem = "";
            this.QuantityFactor = "";
            this.Units = "";
            this.Value = "";
        }
        public string AlignmentName { get; set; }
        public string ApplicationName { get; set; }
        public string Block { get; set; }
        public string BlockLibrary { get; set; }
        public string BlockScale { get; set; }
        public string CategoryPath { get; set; }
        public string ComputeMethod { get; set; }
        public string ComputeMethodType { get; set; }
        public string Description { get; set; }
        public string BarrierWidth { get; set; }
        public string ConstructionPhase { get; set; }
        public string Cycles { get; set; }
        public string Duration { get; set; }
        public string Frequency { get; set; }
        public string DesignNotes { get; set; }
        public string Function { get; set; }
        public string LengthRestriction { get; set; }
        public string Layer { get; set; }
        public string PayItem { get; set; }
        public string QuantityFactor { get; set; }
        public string Units { get; set; }
        public string Value { get; set; }
    }
}
