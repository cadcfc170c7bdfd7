namespace Bentley.RalmeNo.CadSystem
    {
    /// <summary>
    /// Defines the scope of the search.
    /// </summary>
    [System.Flags]
    public enum GraphicalFilterScanScope
        {
        /// <summary>
        /// Search all elements in model
        /// </summary>
        AllElements = 1,
        /// <summary>
        /// SelectedElements
        /// </summary>
        SelectedElements = 2,
        /// <summary>
        /// If any elements are currently selected then search those otherwise search
        /// all the elements in the model.
        /// </summary>
        SelectedElementOrAllElements = 3, // Note this is an OVERLOADED mode
        /// <summary>
        /// if reference file is attached, it will also be scaned
        /// </summary>
        ProcessReferenceFiles = 4,
        }
    }
