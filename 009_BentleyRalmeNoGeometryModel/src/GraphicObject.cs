using Bentley.RalmeNo;
using Bentley.RalmeNo.ContentManagementModel.GraphicalComponent;
using Bentley.RalmeNo.Model;
using System;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.DomainModel;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Object for holding a content management element graphic.
    /// </summary>
    public sealed class GraphicObject : GraphicContainer
    {
        /// <summary>
        /// Class method for mult-assembly create,
        /// </summary>
        /// <returns>a instance of GraphicObject</returns>
        internal static GraphicObject Create()
        { 
            return new GraphicObject();
        }

        /// <summary>
        /// An empty internal override; the name states that types outside this assembly are not to
        /// derive from GraphicContainer.
        /// </summary>
        internal override void DoNotInheritFromGraphicContainerInAnOutsideAssembly()
        {
        }

        private GraphicObject()
        {
        }

        private GraphicObject(object handle, GeometricSpace geometricSpace) : base (geometricSpace)
        {
            m_cadGraphicHandle = handle;
        }
        /// <summary>
        /// Chains to the handle constructor first, so the space and handle are set before the group
        /// name and the selection flag.
        /// </summary>
        private GraphicObject(object handle, GeometricSpace geometricSpace, string groupName, bool selectAllElement) : this (handle, geometricSpace)
        {
            m_groupName = groupName;
            m_selectAllElements = selectAllElement;
        }

        /// <summary>
        /// Return or set the graphic handle for a CAD object in the platform.
        /// </summary>
        public object GraphicHandle
        {
            get
            {
                return m_cadGraphicHandle;
            }
            set
            {
                m_cadGraphicHandle = value;
            }
        }

        /// <summary>
        /// Factory class for GraphicObject.
        /// </summary>
        public class Factory
        {
            /// <summary>
            /// Class method to create the GraphicObject.
            /// </summary>
            /// <param name="handle"></param>
            /// <param name="geometricSpace"></param>
            /// <param name="groupName"></param>
            /// <returns>a instance of GraphicObject</returns>
            public static GraphicObject CreateGraphicObject (object handle, GeometricSpace geometricSpace, string groupName)
            {
                // The overload without the flag selects all elements by default.
                return new GraphicObject(handle, geometricSpace, groupName, true);
            }

            public static GraphicObject CreateGraphicObject (object handle, GeometricSpace geometricSpace, string groupName, bool selectAllElements)
            {
                return new GraphicObject (handle, geometricSpace, groupName, selectAllElements);
            }
        }

        /// <summary>
        /// Returns or sets the FeatureDefinition groupName assoicated with this element.
        /// </summary>
        public string GroupName
        {
            get
            {
                return m_groupName;
            }
            internal set
            {
                m_groupName = value;
            }
        }

        public bool SelectAllElements
        {
            get
            {
                return m_selectAllElements;
            }
            internal set
            {
                m_selectAllElements = value;
            }
        }

        private object m_cadGraphicHandle;
        private bool m_selectAllElements;
        /// <summary>
        /// Starts as an empty string rather than null for instances made through Create. The
        /// factory constructors store groupName as given, so a null passed in stays null.
        /// </summary>
        private string m_groupName = string.Empty;
    }
}
