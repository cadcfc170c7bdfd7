using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using System;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Holds the format GUID for Double entries. 
    /// </summary>
    public class ECDoubleTypeConverter
        {

        /// <summary>
        /// The unique Format GUID for the Double format.
        /// </summary>
        public const string FormatGuid = "{2312BC85-66CD-4800-B115-AE04D839809F}";

        /// <summary>
        /// Cannot be created. The class only holds FormatGuid.
        /// </summary>
        private ECDoubleTypeConverter ()
            {
            }
        }
    }
