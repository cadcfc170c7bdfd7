/*
 * Lazily created singleton that reads localized strings from this assembly's LocalizableStrings
 * resource through StringLocalizerBase; the symbol provider uses it for its published names and
 * descriptions.
 */
using System.Reflection;
using Bentley.RalmeNo.ResourceManager;

namespace Bentley.RalmeNo.Objects.Presentation
{
    internal class StringLocalizer : StringLocalizerBase
    {
        private static StringLocalizer m_stringLocalizer;

        public static StringLocalizer Instance
        {
            get
            {
                if (m_stringLocalizer == null)
                {
                    m_stringLocalizer = new StringLocalizer();
                }

                return m_stringLocalizer;
            }
        }

        /// <summary>
        /// Private, so Instance is the only way to obtain a localizer.
        /// </summary>
        private StringLocalizer()
            : base("Bentley.RalmeNo.Objects.Presentation.LocalizableStrings", Assembly.GetExecutingAssembly())
        {
        }
    }
}
