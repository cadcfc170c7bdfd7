/*
 * Supplies one lazily created, shared localizer over the executing assembly's LocalizableStrings
 * resources; its Instance hides the base class member and builds the object on first access.
 */
using System.Reflection;

using Bentley.RalmeNo.ResourceManager;

namespace Bentley.RalmeNo.Formatting
    {
    internal class StringLocalizer : StringLocalizerBase
        {
        private static StringLocalizer m_stringLocalizer;

        public static new StringLocalizer Instance
            {
            get
                {
                if ( m_stringLocalizer == null )
                    m_stringLocalizer = new StringLocalizer();

                return m_stringLocalizer;
                }
            }

        /// <summary>
        /// Private, so Instance is the only way to obtain one.
        /// </summary>
        private StringLocalizer() : base ("Bentley.RalmeNo.Formatting.LocalizableStrings", Assembly.GetExecutingAssembly()) { }
        }
    }
