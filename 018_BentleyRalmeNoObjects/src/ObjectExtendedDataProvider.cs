using System;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// Defines an abstract base class for extended data providers.
    /// </summary>
    public abstract class ObjectExtendedDataProvider<Type> : IObjectExtendedDataProvider<Type>
        {
        #region Implementation of Protected methods

        /// <summary>
        /// Gets the extended data.
        /// </summary>
        protected abstract Type _GetExtendedData (object obj);

        /// <summary>
        /// Sets the extended data.
        /// </summary>
        protected abstract void _SetExtendedData (object obj, Type val);

        #endregion

        #region Implementation of IObjectExtendedDataProvider<Type>
        /// <summary>
        /// These are explicit implementations, reachable only through
        /// IObjectExtendedDataProvider&lt;Type&gt;; derived classes supply the behaviour through
        /// the protected abstract methods. Inside this class, Type names the generic parameter, not
        /// System.Type.
        /// </summary>
        Type IObjectExtendedDataProvider<Type>.GetExtendedData ( object obj )
            {
            return _GetExtendedData (obj);
            }

        void IObjectExtendedDataProvider<Type>.SetExtendedData ( object obj, Type val )
            {
            _SetExtendedData (obj, val);
            }
        #endregion
        }
    }
