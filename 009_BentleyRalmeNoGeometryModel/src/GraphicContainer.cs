using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// A GraphicContainer is an extension of the base class Entity.  It is analogous to other
    /// Entity classes in that it is abstracted from the CAD/Database Physical forms (DGN and ECDb file).
    /// A GraphicContainer consists of a 3d or 2d space that may contain other GraphicContainers or EcInstances.
    /// It's the base class for the concrete classes Scene and SlaveGraphic.
    /// <para/>
    /// Prior to it being a GraphicContainer (Scene and SlaveGraphic), this abstract class existed as 
    /// IGeometricContainer.  It was replaced by this class when geometry was added to business logic, providing 
    /// a simpler form for the API.
    /// </summary>
    public abstract class GraphicContainer : Entity
    {
        private bool m_is3d;
        /// <summary>
        /// Being internal and abstract, this member cannot be overridden outside this assembly, so
        /// no class there can derive from GraphicContainer.
        /// </summary>
        internal abstract void DoNotInheritFromGraphicContainerInAnOutsideAssembly();

        private IObjectHolder m_geometricSpaceHolder = new ObjectHolder();

        /// <summary>
        /// Prevents a default instance of the <see cref="GraphicContainer"/> class from being created.
        /// </summary>
        protected GraphicContainer() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="GraphicContainer"/> class.
        /// </summary>
        /// <param name="geometricSpace">The geometric space.</param>
        protected GraphicContainer(GeometricSpace geometricSpace)
        {
            // Only a ThreeDSpace makes the container 3d; any other space, or the parameterless
            // constructor, leaves Is3d false until the internal setter changes it.
            if (geometricSpace is ThreeDSpace)
                m_is3d = true;
            m_geometricSpaceHolder.ObjectReference = geometricSpace;
        }

        /// <summary>
        /// Connected Container may exist in 2d space (false) or 3d space (true).
        /// </summary>
        public bool Is3d
        {
            get { return m_is3d; }
            internal set { m_is3d = value; }
        }

        internal IObjectHolder GeometricSpaceHolder
        {
            get { return m_geometricSpaceHolder; }
            set { m_geometricSpaceHolder = value; }
        }

        /// <summary>
        /// Space that the container lies within.
        /// </summary>
        public GeometricSpace GeometricSpace
        {
            // Null when the holder is unset or its reference is not a GeometricSpace.
            get { return m_geometricSpaceHolder.ObjectReference as GeometricSpace; }
        }
    }
}
