/*
 * Holds a file name, model name and error message for one error, each set after construction.
 */
namespace SheetInfo
{
    public class ProcessError
    {
        #region public properties

        public string fileName { get; set; }
        public string modelName { get; set; }
        public string errorMessage { get; set; }


        #endregion

        #region constructor
        /// <summary>
        /// Leaves all three properties null until a caller assigns them.
        /// </summary>
        public ProcessError()
        {

        }
        #endregion
    }
}
