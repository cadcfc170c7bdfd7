/*
 * Makes a ScalableMeshSurface adaptor usable with foreach. Both GetEnumerator forms go through
 * GetEnumeratorExp, which wraps an adaptor in a ScalableMeshSurfaceEnumerator: one made by the
 * generator when set, otherwise the adaptor passed to the constructor.
 */
using Bentley.Cif.GeometryModel.SDK;
using Bentley.Cif.SDK;
using System.Runtime.CompilerServices;
using System.Collections;
using System.Collections.Generic;


namespace Bentley.RalmeNo.SDK
{
    #region ScalableMeshSurface

    /// <summary>   IEnumerable Class for collection of ScalableMeshSurface </summary>
    /// Provides support for enumerating the collections by non native code.
    internal class ScalableMeshSurfaceEnumerable : System.Collections.Generic.IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.ScalableMeshSurface>
    {
        private Bentley.RalmeNo.SDK.ScalableMeshSurfaceAdaptorBase m_col;
        /// <summary>
        /// Null after construction; a set delegate supplies a separate adaptor for each enumerator.
        /// </summary>
        private Generator m_generator;

        // Constructor
        public ScalableMeshSurfaceEnumerable(Bentley.RalmeNo.SDK.ScalableMeshSurfaceAdaptorBase col)
        {
            m_generator=null;
            m_col = col;
        }

        public virtual System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.ScalableMeshSurface> GetEnumeratorExp()
        {
            if (null != m_generator)
            {
                // A generated adaptor is wrapped without a Reset.
                return new  ScalableMeshSurfaceEnumerator (m_generator());
            }
            // Typed as the interface, so the Reset below is the IEnumerator one.
            System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.ScalableMeshSurface> enumerator = new  ScalableMeshSurfaceEnumerator (m_col);
            // The stored adaptor is the same object for every enumerator this class returns, so
            // each one is reset before it is handed out.
            enumerator.Reset();
            return enumerator;
        }

    #region IEnumerable<ScalableMeshSurface> Members
        System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.ScalableMeshSurface> System.Collections.Generic.IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.ScalableMeshSurface>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }
    #endregion

    #region IEnumerable Members
        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }
    #endregion
        
        #region Generator
        public delegate Bentley.RalmeNo.SDK.ScalableMeshSurfaceAdaptorBase Generator();
        #endregion
    };
    #endregion
}
