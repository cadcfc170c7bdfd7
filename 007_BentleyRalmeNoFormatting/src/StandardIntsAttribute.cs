using System;

using Bentley.RalmeNo.ResourceManager;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Attribute for describing a distance in either master or sub units when that distance represents
    /// a 'special' value.  This attribute should be placed on all classes derived from <see cref="DistanceEntry"/>.
    /// </summary>
    [AttributeUsageAttribute(AttributeTargets.Class, Inherited = true, AllowMultiple = false)]
    public sealed class StandardIntsAttribute : Attribute
        {
        /// <summary>
        /// Parallel arrays: display string i names standard value i, so both must stay the same
        /// length.
        /// </summary>
        private string[] m_displayStrings;
        private int[] m_standardValues;
        private bool m_mustBeFromList;
        private IStringLocalizer m_stringLocalizer;

        /// <summary>
        /// Constructor that describes a group of strings abd distances that
        /// represent a 'special' value.
        /// </summary>
        /// <param name="displayStrings">Strings to display</param>
        /// <param name="standardValues">Corresponding subunit value</param>
        /// <param name="mustBeFromList">If true, value be from standard list of strings. if false, any value accepted (IsValid = true)</param>
        /// <param name="localizer">String localizer used to localize displayString</param>
        public StandardIntsAttribute (string[] displayStrings, int[] standardValues, bool mustBeFromList, IStringLocalizer localizer)
            {
            if (displayStrings == null)
                throw new ArgumentNullException("displayStrings");

            if (standardValues == null)
                throw new ArgumentNullException("standardValues");

            // Comparing upper bounds is the same as comparing lengths for these one-dimensional
            // arrays; two empty arrays both give -1 and pass.
            if (displayStrings.GetUpperBound(0) != standardValues.GetUpperBound(0))
                throw new ArgumentOutOfRangeException("displayStrings");


            this.m_displayStrings = displayStrings;
            this.m_standardValues = standardValues;
            this.m_mustBeFromList = mustBeFromList;
            // The localizer is not null-checked here; a null one only fails later, when
            // DisplayStrings is called.
            this.m_stringLocalizer = localizer;
            }

        /// <summary>
        /// Return the current localization of the display strings.
        /// </summary>
        /// <returns>The localized display strings</returns>
        public string[] DisplayStrings ()
            {
            // A new array is built on every call, so the strings follow the localizer's current
            // culture at the time of the call.
            string[] returnStrings = new string[this.m_displayStrings.Length];
                for (int i = 0; i < this.m_displayStrings.Length; ++i)
                    {
                    returnStrings[i] = this.m_stringLocalizer.GetLocalizedString(this.m_displayStrings[i]);
                    }
            return returnStrings; 
            }

        /// <summary>
        /// Returns the current list of standard values.
        /// </summary>
        /// <returns>The list of standard numbers</returns>
        public int[] StandardValues ()
            {
            // Returns the stored array itself, not a copy, so a caller that writes into it changes
            // the values this attribute reports.
            return this.m_standardValues;
            }

        /// <summary>
        /// If true, value must be a member of the standard value list.
        /// </summary>
        public bool MustBeFromList { get { return this.m_mustBeFromList; } }

        /// <summary>
        /// The <see cref="IStringLocalizer"/> used to localize the display strings.
        /// </summary>
        public IStringLocalizer Localizer { get { return this.m_stringLocalizer; } }
        }
    }
