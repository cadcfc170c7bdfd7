/*
 * Supplies one shared localizer, built on the first read of Instance from a fixed resource name
 * and the executing assembly.
 */
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using Bentley.RalmeNo.ResourceManager;

namespace Bentley.RalmeNo.GraphicalFiltersModel
    {
    internal class StringLocalizer : StringLocalizerBase
        {
        private static StringLocalizer s_instance;

        /// <summary>
        /// Gets the singleton for this class
        /// </summary>
        public static StringLocalizer Instance
            {
            get
                {
                // The first call builds the instance, and later calls return the same object.
                if (s_instance == null)
                    {
                    s_instance = new StringLocalizer();
                    }

                return s_instance;
                }
            }


        /// <summary>
        /// Private so that Instance is the only way to obtain one.
        /// </summary>
        private StringLocalizer() :
            base("Bentley.RalmeNo.GraphicalFiltersModel.LocalizableStrings", Assembly.GetExecutingAssembly())
            {
            }
        }
    }
