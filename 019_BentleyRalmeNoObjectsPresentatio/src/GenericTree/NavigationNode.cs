/*
 * Declares the shared base of every tree node: the root node it hangs under, the object space it
 * reads, and the members that each node type must supply for children and names. Virtual defaults
 * cover the icon, the colors and the key, and nodes that show objects or relationships override
 * them.
 */
using System.Collections.Generic;
using Bentley.RalmeNo.Objects.Engine;
using Bentley.ECObjects.Schema;
using Color = System.Drawing.Color;

namespace Bentley.RalmeNo.Objects.Presentation.GenericTree
{
    internal abstract class NavigationNode
    {
        /// <summary>
        /// Every node keeps the same RootNode, and derived nodes reach the control settings and the
        /// class status Dict through it.
        /// </summary>
        RootNode m_parent;

        public abstract bool CanHaveChildren();

        public abstract IEnumerable<NavigationNode> GetChildren();

        public abstract string GetName();

        public abstract string GetDisplayName();


        public NavigationNode(RootNode parent, IObjectSpace objectSpace)
        {
            m_parent = parent;
            ObjectSpace = objectSpace;
        }
        protected RootNode Parent
        {
            get { return m_parent; }
        }

        protected IObjectSpace ObjectSpace { get; private set; }

        /// <summary>
        /// Null when the object space is not the engine ObjectSpace, and derived members that call
        /// engine-only queries depend on it being that type.
        /// </summary>
        protected Bentley.RalmeNo.Objects.Engine.ObjectSpace EngineObjectSpace
        {
            get { return ObjectSpace as Bentley.RalmeNo.Objects.Engine.ObjectSpace; }
        }

        #region INavigationPresentation Members

        public virtual int GetImageIndex()
        {
            return (int)NavigationNodeImageIndex.RootNode;
        }

        public virtual Color GetForegroundColor()
        {
            return Color.FromArgb(40, 40, 40);
        }

        public virtual Color GetBackgroundColor()
        {
            return Color.White;
        }

        /// <summary>
        /// Null means the node stands for no object; object and relationship nodes return their
        /// keys.
        /// </summary>
        public virtual ObjectKey GetKey()
        {
            return null;
        }
        #endregion

    }
}
