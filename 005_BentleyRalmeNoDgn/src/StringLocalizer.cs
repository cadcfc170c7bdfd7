/*
 * Provides one lazily created localizer that reads the LocalizableStrings resources from the
 * assembly containing this class.
 */
using Bentley.RalmeNo.ResourceManager;
using System.Reflection;

namespace Bentley.RalmeNo.Dgn
    {
    internal class StringLocalizer : StringLocalizerBase
        {
        private static StringLocalizer s_stringLocalizer;

        /// <summary>
        /// Private, so instances come only through Instance, which keeps one shared localizer.
        /// </summary>
        private StringLocalizer () : base ("LocalizableStrings", Assembly.GetExecutingAssembly ())
            {
            }

        public static StringLocalizer Instance
            {
            get
                {
                if (null == s_stringLocalizer)
                    {
                    s_stringLocalizer = new StringLocalizer();
                    }

                return s_stringLocalizer;
                }
            }
        }
    }
