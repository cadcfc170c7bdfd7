using System;
using Bentley.RalmeNo.Graphics;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Objects.Presentation.MSCommands
{
    /// <summary>
    /// ManipulatorProvider handles user interaction for manipulating a civil object.
    /// </summary>
    public abstract class ManipulatorProvider
    {
        /// <summary>
        /// This method is called to obtain a vertex manipulator for the indicated object. If
        /// the object does not have any vertices, you may return null for this method.
        /// </summary>
        /// <param name="obj">object being edited</param>
        /// <returns>An object of type <see cref="IVertexManipulator"/>.</returns>
        public virtual IVertexManipulator GetVertexManipulator(Object obj)
        {
            // The default for objects without vertices; an override returns a manipulator when the
            // object has vertices.
            return null;
         }
    }
}
