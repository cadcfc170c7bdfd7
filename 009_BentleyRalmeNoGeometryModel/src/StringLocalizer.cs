using System;
using System.Reflection;
using Bentley.RalmeNo.ResourceManager;

namespace Bentley.RalmeNo.GeometryModel
    {
    internal class StringLocalizer : StringLocalizerBase
        {
        private static StringLocalizer s_instance = null;

        private StringLocalizer ()
            : base ("Bentley.RalmeNo.GeometryModel.LocalizableStrings", Assembly.GetExecutingAssembly ())
            {
            }


        public static StringLocalizer Instance
            {
            get
                {
                if (s_instance == null)
                    s_instance = new StringLocalizer ();
                return s_instance;
                }
            }


        /// <summary>
        /// This provides a means to handle parameters to resource strings as if they were resources themselves.
        /// Replaces parameters as though they were StringIds
        /// </summary>
        /// <param name="resourceString"></param>
        /// <param name="parameters"></param>
        /// <returns></returns>
        internal String GetLocalizedString(String resourceString, String[] parameters)
            {
            // The looked-up text is filled in order, so parameters[0] replaces every "#1",
            // parameters[1] every "#2", and so on. For example, "Length #1 exceeds #2" with { "5",
            // "10" } gives "Length 5 exceeds 10". An empty array returns the localized text
            // unchanged, and a null array throws before any replacement.
            String returnString = Instance.GetLocalizedString(resourceString);  //this will handle the localization

            //Replace the parameters in the returned string.
            for (int i = 0; i < parameters.Length; i++)
                returnString = returnString.Replace("#" + (i + 1), parameters[i]);

            return returnString;
            }
        }
    }
