/*
 * Supplies a fallback handler that labels every object with one fixed name passed to its
 * constructor. It acts as its own display handler, returns empty descriptions and reports objects
 * as unnamed. It hands out a private nav object that reports just that name.
 */
using Bentley.RalmeNo.CadSystem;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects.Presentation
{
    internal class DefaultHandler : ObjectHandler, IDisplayHandler
    {
        private string m_objectName;

        public DefaultHandler(string name)
            : base()
        {
            m_objectName = name;
        }

        public override NavObject NavObject
        {
            get
            {
                // Builds a new nav object on each read, so two reads never return the same
                // instance.
                return new DefaultNavObject(m_objectName);
            }
        }

        public override IDisplayHandler DisplayHandler
        {
            get
            {
                return this;
            }
        }

        #region IDisplayHandler Members

        public string GetPathDescription(object obj, IDisplayPath path)
        {
            return string.Empty;
        }

        public string GetDescription(object obj, int desiredLength)
        {
            return string.Empty;
        }

        public string GetDisplayName(object obj)
        {
            // The object argument is ignored; every object gets the name passed to the
            // constructor.
            return m_objectName;
        }

        public bool IsNamed(object obj)
        {
            return false;
        }

        #endregion
        private class DefaultNavObject : NavObject
        {
            private string m_objectName;

            public DefaultNavObject(string name)
            {
                m_objectName = name;
            }
            public override string GetName()
            {
                return m_objectName;
            }
        }
    }
}
