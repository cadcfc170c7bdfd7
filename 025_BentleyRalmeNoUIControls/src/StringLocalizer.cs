/*
 * Gives the assembly one lazily created localizer reading the LocalizableStrings resources.
 */
using System.Reflection;

namespace Bentley.RalmeNo.UI.Controls
    {
    internal class StringLocalizer : Bentley.RalmeNo.ResourceManager.StringLocalizerBase
        {
        private static StringLocalizer s_instance;

        /// <summary>
        /// Private, so Instance is the only way to obtain one.
        /// </summary>
        private StringLocalizer ()
            : base ("Bentley.RalmeNo.UI.Controls.LocalizableStrings", Assembly.GetExecutingAssembly ())
            {
            }

        public static StringLocalizer Instance
            {
            get
                {
                if (null == s_instance)
                    s_instance = new StringLocalizer ();
                return s_instance;
                }
            }
        }

    }
