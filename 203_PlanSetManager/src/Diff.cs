
/*
 * Holds, for one model of one file, two parallel sets of sheet field values, one prefixed Current_
 * and one Saved_, so each field can be read side by side. The constructor fills only the
 * identifying values and both sheet numbers, and every other property is a string left null until
 * a caller assigns it.
 */
namespace PlanSetManager
{
    /// <summary>
    /// Carries no comparison logic of its own, so deciding which fields differ is up to the code
    /// that reads these pairs.
    /// </summary>
    public class Diff
    {
        /// <summary>
        /// Identify the model the pair of value sets belongs to; they are set from the
        /// constructor's arguments, but the public setters let callers replace them later.
        /// </summary>
        public string shortFilename { get; set; }
        public string modelName { get; set; }
        public string sheetNumber { get; set; }

        /// <summary>
        /// The Current_ properties mirror the Saved_ properties field for field with identical
        /// suffixes, so a field X is compared by reading Current_X against Saved_X.
        /// </summary>
        public string Current_sheetNumber { get; set; }
        public string Current_modelDescription { get; set; }
        public string Current_sheetSequence { get; set; }
        public string Current_fpidNuber { get; set; }
        public string Current_topCounty { get; set; }
        public string Current_middleCounty { get; set; }
        public string Current_bottomCounty { get; set; }
        public string Current_roadNumber { get; set; }
        public string Current_peName { get; set; }
        public string Current_peLicense { get; set; }
        public string Current_peType { get; set; }
        public string Current_companyName { get; set; }
        public string Current_companyStreet { get; set; }
        public string Current_companyCity { get; set; }
        public string Current_companyState { get; set; }
        public string Current_companyZip { get; set; }
        public string Current_companyPhone { get; set; }
        public string Current_companyFax { get; set; }
        public string Current_facNote { get; set; }
        public string Current_bridgeNumber { get; set; }
        public string Current_projectDescription { get; set; }
        public string Current_drawnBy { get; set; }
        public string Current_drawnByDate { get; set; }
        public string Current_drawnCheckedBy { get; set; }
        public string Current_drawnCheckedByDate { get; set; }
        public string Current_designedBy { get; set; }
        public string Current_designedByDate { get; set; }
        public string Current_designCheckedBy { get; set; }
        public string Current_designCheckedByDate { get; set; }

        /// <summary>
        /// Apart from Saved_sheetNumber, these remain null after construction.
        /// </summary>
        public string Saved_sheetNumber { get; set; }
        public string Saved_modelDescription { get; set; }
        public string Saved_sheetSequence { get; set; }
        public string Saved_fpidNuber { get; set; }
        public string Saved_topCounty { get; set; }
        public string Saved_middleCounty { get; set; }
        public string Saved_bottomCounty { get; set; }
        public string Saved_roadNumber { get; set; }
        public string Saved_peName { get; set; }
        public string Saved_peLicense { get; set; }
        public string Saved_peType { get; set; }
        public string Saved_companyName { get; set; }
        public string Saved_companyStreet { get; set; }
        public string Saved_companyCity { get; set; }
        public string Saved_companyState { get; set; }
        public string Saved_companyZip { get; set; }
        public string Saved_companyPhone { get; set; }
        public string Saved_companyFax { get; set; }
        public string Saved_facNote { get; set; }
        public string Saved_bridgeNumber { get; set; }
        public string Saved_projectDescription { get; set; }
        public string Saved_drawnBy { get; set; }
        public string Saved_drawnByDate { get; set; }
        public string Saved_drawnCheckedBy { get; set; }
        public string Saved_drawnCheckedByDate { get; set; }
        public string Saved_designedBy { get; set; }
        public string Saved_designedByDate { get; set; }
        public string Saved_designCheckedBy { get; set; }
        public string Saved_designCheckedByDate { get; set; }

        /// <summary>
        /// Stores the four arguments as given, with no null checks or trimming; for example new
        /// Diff("plans/a", "Sheet1", "3", "4") yields Current_sheetNumber "3" and Saved_sheetNumber
        /// "4", while Current_peName and the other fields stay null.
        /// </summary>
        public Diff(string relFilename, string model, string currentNumber, string savedNumber)
        {
            shortFilename = relFilename;
            modelName = model;
            Current_sheetNumber = currentNumber;
            Saved_sheetNumber = savedNumber;
        }
    }
}
