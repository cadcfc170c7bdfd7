using Bentley.RalmeNo.Objects.Presentation;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// Holder for Bentley.RalmeNo.Objects.NavPropertyEnabler's name
    /// </summary>
    public class NavEnablerNameHolder : IECNamed
    {
        #region Member variables

        /// <summary>
        /// Created on first use, not guarded against threads; two callers could each build one, but
        /// they hold the same name.
        /// </summary>
        private static NavEnablerNameHolder s_instance;
        private string m_name;
        private string m_displayLabel;
        
        #endregion
        #region Constructor
        
        private NavEnablerNameHolder(string name, string diplaylabel)
        {
            m_name = name;
            m_displayLabel = diplaylabel;
        }
        #endregion
        #region IECName public methods
        /// <summary>
        /// NavPropertyEnabler name holder
        /// </summary>
        public static NavEnablerNameHolder Instance
        {
            get
            {
                if (s_instance == null)
                    s_instance = new NavEnablerNameHolder("Bentley.RalmeNo.Objects.NavPropertyEnabler", string.Empty);

                return s_instance;
            }
        }
        /// <summary>
        /// Gets or sets the display label used in UI
        /// </summary>
        /// <returns></returns>
        public string DisplayLabel
        {
            get { return m_displayLabel; }
            // Setters change the single shared instance, so every user sees the new value.
            set { m_displayLabel = value; }
        }

        /// <summary>
        /// Name is an alphanumeric string which uniquely defines the name for an EC object. 
        /// </summary>
        /// <returns>Name is an alphanumeric string which uniquely defines the name for an EC object</returns>
        public string Name
        {
            get { return m_name; }
            set { m_name = value; }
        }

        /// <summary>
        /// Indicates whether the displayLabel is set on the EC object. If false, the display label is locale..
        /// </summary>
        /// <returns></returns>
        public bool IsDisplayLabelDefined
        {
            // Always true, whatever the label holds, so callers use DisplayLabel as is, even when
            // it is empty.
            get { return true; }
        }
        #endregion
    }
}
