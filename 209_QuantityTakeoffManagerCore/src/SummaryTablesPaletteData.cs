/*
 * Extends the shared palette options with one flag per summary table category, plus output choices
 * for CSV files, opening results and the output directory. Every flag starts false and the
 * directory starts empty.
 */
namespace QuantityTakeoffManagerCore
{
    public class SummaryTablesPaletteData : PaletteData
    {
        public bool BarrierWallsChecked { get; set; } = false;
        public bool CurbAndTrafficSeparatorsChecked { get; set; } = false;
        public bool DitchPavementChecked { get; set; } = false;        
        public bool DrivewaysChecked { get; set; } = false;
        public bool EdgedrainChecked { get; set; } = false;
        public bool ErosionControlChecked { get; set; } = false;
        public bool FencingChecked { get; set; } = false;
        public bool FrenchDrainChecked { get; set; } = false;
        public bool GuardrailChecked { get; set; } = false;
        public bool MailboxesChecked { get; set; } = false;
        public bool MiscAsphaltChecked { get; set; } = false;
        public bool PavementChecked { get; set; } = false;
        public bool PedestrianLCDChecked { get; set; } = false;
        public bool PerformanceTurfChecked { get; set; } = false;
        public bool PermanentCrashCushionsChecked { get; set; } = false;
        /// <summary>
        /// This is a separate flag from PermanentCrashCushionsChecked, so either table can be
        /// chosen on its own.
        /// </summary>
        public bool PermanentCrashCushions2019Checked { get; set; } = false;
        public bool RailingChecked { get; set; } = false;
        public bool SideWalkChecked { get; set; } = false;
        public bool TemporaryCrashCushionsChecked { get; set; } = false;
        public bool TrenchDrainChecked { get; set; } = false;
        public bool TurnoutsChecked { get; set; } = false;
        public bool UnderdrainChecked { get; set; } = false;
        public bool UtilityAdjustmentsChecked { get; set; } = false;
        /// <summary>
        /// This flag and the next one are output options, not table categories.
        /// </summary>
        public bool CreateCsvFiles { get; set; } = false;
        public bool OpenOutputFiles { get; set; } = false;
        /// <summary>
        /// Empty by default; nothing in this class requires a directory to be set before output.
        /// </summary>
        public string OutputFileDirectory { get; set; } = "";
    }
}
