/*
 * Holds an object key together with the view rotation in which the object was located.
 * ActionsProvider reads only KeyForObjectHandler from it; both values are fixed at construction.
 */
namespace Bentley.RalmeNo.Objects.Presentation
{
    #region using

    using Bentley.GeometryNET;
    using Bentley.RalmeNo.Graphics;
    using Bentley.RalmeNo.CadSystem;
    using Bentley.RalmeNo.CadSystem.ElementHandlers.Tools;

    #endregion

    internal class ViewLocatedObjectKeyHolder : IViewLocatedObjectKeyHolder
    {
        private ObjectKey m_oKey;
        private ViewRotationType m_viewRotation;
         
        /// <summary>
        /// With this constructor, ViewRotation keeps the default value of ViewRotationType.
        /// </summary>
        public ViewLocatedObjectKeyHolder(ObjectKey oKey)
        {   
            m_oKey = oKey;
        }

        public ViewLocatedObjectKeyHolder(ObjectKey oKey, ViewRotationType viewRotation)
        {
            m_oKey = oKey;
            m_viewRotation = viewRotation;
        }

        #region IObjectKeyHolder Members

        public ObjectKey KeyForObjectHandler
        {
            get { return m_oKey; }
        }

        #endregion

        #region IViewLocatedKeyHolder Members

        /// <summary>
        /// The rotation as passed to the two-argument constructor, with no check against the
        /// current view.
        /// </summary>
        public ViewRotationType ViewRotation
        {
            get { return m_viewRotation; }
        }

        #endregion
    }
}
