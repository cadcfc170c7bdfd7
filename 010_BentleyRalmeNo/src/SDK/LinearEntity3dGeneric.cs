/*
 * Lets managed code walk a LinearEntity3d collection base with foreach. The enumerable builds an
 * enumerator over either a generated collection or the one it was given, resetting the stored one
 * first; the enumerator then forwards Current, MoveNext and Reset to that collection, which holds
 * the position. Enumerators built on the stored collection therefore share one position.
 */
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using System;
using System.Collections;
using System.Collections.Generic;


namespace Bentley.RalmeNo.SDK
{
    #region LinearEntity3d

    /// <summary>   Iterator Class for collection of LinearEntity3d </summary>
    internal class LinearEntity3dEnumerator: IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.LinearEntity3d>
    {
        /// <summary>
        /// Shared, not owned: disposing the enumerator does not dispose this collection.
        /// </summary>
        private Bentley.RalmeNo.SDK.LinearEntity3dCollectionBase m_col;
        public LinearEntity3dEnumerator(Bentley.RalmeNo.SDK.LinearEntity3dCollectionBase col)
        {
            m_col = col;
        }

        #region IEnumerator<LinearEntity3d> Members

        Bentley.RalmeNo.GeometryModel.SDK.LinearEntity3d IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.LinearEntity3d>.Current
        {
            get
            {
                // Reads the collection's current item; what it gives before the first MoveNext is
                // up to the collection.
                return m_col.GetCurrent ();
            }
        }

        #endregion

        #region IEnumerator Members

        public object Current
        {
            get
            {
                // Casts to the generic interface to reach the explicit Current, so both views
                // agree.
                return ((IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.LinearEntity3d>)this).Current;
            }
        }

        public void Reset()
        {
         m_col.Reset();
        }

        [return: MarshalAs (UnmanagedType.U1)] 
        public bool MoveNext()
        {
        return m_col.MoveNext ();
        }

        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs (UnmanagedType.U1)]bool disposing) 
        {
        }
        public void Dispose()
        {
            Dispose( true );
            System.GC.SuppressFinalize( this );
        }
        #endregion
    };
    /// <summary>   IEnumerable Class for collection of LinearEntity3d </summary>
    /// Provides support for enumerating the collections by non native code.
    internal class LinearEntity3dEnumerable : System.Collections.Generic.IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.LinearEntity3d>
    {
        private Bentley.RalmeNo.SDK.LinearEntity3dCollectionBase m_col;
        /// <summary>
        /// Null after construction; a set delegate gives each enumerator a collection of its own.
        /// </summary>
        private Generator m_generator;

        // Constructor
        public LinearEntity3dEnumerable(Bentley.RalmeNo.SDK.LinearEntity3dCollectionBase col)
        {
            m_generator=null;
            m_col = col;
        }

        public virtual System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.LinearEntity3d> GetEnumeratorExp()
        {
            if (null != m_generator)
            {
                // A generated collection is wrapped without a Reset.
                return new  LinearEntity3dEnumerator (m_generator());
            }
            var enumerator = new  LinearEntity3dEnumerator (m_col);
            // Calls the collection's Reset through the enumerator, since m_col is shared and an
            // earlier foreach may have moved it.
            enumerator.Reset();
            return enumerator;
        }

    #region IEnumerable<LinearEntity3d> Members
        System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.LinearEntity3d> System.Collections.Generic.IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.LinearEntity3d>.GetEnumerator()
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
        public delegate Bentley.RalmeNo.SDK.LinearEntity3dCollectionBase Generator();
        #endregion
    };
    #endregion
}
