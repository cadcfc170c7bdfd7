using System;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// Keeps extended data outside the object itself, so any object can be given data without
    /// implementing an interface. The type parameter is named Type and hides System.Type inside.
    /// </summary>
    public interface IObjectExtendedDataProvider<Type>
        {
        /// <summary>
        /// Gets the extended data.
        /// </summary>
        /// <param name="obj">The object.</param>
        Type GetExtendedData (object obj);

        /// <summary>
        /// Sets the extended data for an object.
        /// </summary>
        /// <param name="obj">The object</param>
        /// <param name="val">The extended data value</param>
        void SetExtendedData (object obj, Type val);
        }
    }
