/*
 * Holds the entity manager values read from an entity's extended data, all as plain strings that
 * default to empty.
 */
using Force.DeepCloner;

namespace QuantityTakeoffManagerCore
{
    public class EntityManagerData
    {
        public EntityManagerData() { }

        public string AlignmentName { get; set; } = "";
        /// <summary>
        /// This default differs from the value the loader requires, so an object whose extended
        /// data carries no application name is never attached.
        /// </summary>
        public string ApplicationName { get; set; } = "AutoCAD";
        public string Block { get; set; } = "";
        public string BlockLibrary { get; set; } = "";
        public string BlockScale { get; set; } = "";
        public string CategoryPath { get; set; } = "";
        public string ComputeMethod { get; set; } = "";
        public string ComputeMethodType { get; set; } = "";
        public string Description { get; set; } = "";
        /// <summary>
        /// This field and the seven after it are filled from adhoc entries and hold only the quoted
        /// fourth part of each entry, with its quotes removed.
        /// </summary>
        public string BarrierWidth { get; set; } = "";
        public string ConstructionPhase { get; set; } = "";
        public string Cycles { get; set; } = "";
        public string Duration { get; set; } = "";
        public string DesignNotes { get; set; } = "";
        public string Function { get; set; } = "";
        public string Frequency { get; set; } = "";
        public string LengthRestriction { get; set; } = "";
        public string Layer { get; set; } = "";
        public string PayItem { get; set; } = "";
        public string QuantityFactor { get; set; } = "";
        public string Units { get; set; } = "";
        /// <summary>
        /// Set from an integer entry (group code 1070) and kept in its string form.
        /// </summary>
        public string Value { get; set; } = "";
    }
}
