/*
 * Base class for managed terrain importers, mirroring the exporter wrapper: a native importer
 * pointer plus a managed importer callback. The unit properties read the native importer
 * preferences. Unlike the exporter, this class offers no setter for the file unit. Dispose
 * destroys and frees the native object once and then clears the pointer.
 */
using System;
using Bentley.TerrainModel;
using Bentley.TerrainModelNET;
using Bentley.GeometryNET;

namespace Bentley.TerrainModelNET.Formats
    {
    /// <summary>
    /// Abstract class for implementations of terrain model importer. Stores the callback functions to use during the import process. 
    /// </summary>
    public abstract unsafe partial class TerrainImporter : IDisposable
        {
        /// <summary>
        /// Owned native wrapper; the preference getters cast it and pass it to the interop layer.
        /// </summary>
        internal _TerrainImporter_Unmanaged* m_unmanaged;
        /// <summary>
        /// Stored on the managed side only; null until a caller assigns it.
        /// </summary>
        internal IImporterCallback m_callback = null;
        #region IDisposable Members

        private void finalizer()
            {
            Dispose(true);
            GC.SuppressFinalize(this);
            }

        /// <summary>
        /// Releases the resources associated with this Object<br>
        /// </br>
        /// </summary>
        public void Dispose()
            {
            Dispose(true);
            GC.SuppressFinalize(this);
            }
        private void destructor()
            {
            _TerrainImporter_Unmanaged* tmp = m_unmanaged;
            // A null pointer skips the native teardown, which lets Dispose be called more than
            // once.
            if (tmp != null)
                {
                // The destructor must run before Delete frees the underlying block.
                _InteropMethods.destructTerrainImporter(tmp);
                _InteropMethods.Delete(tmp, 16ul);
                }
            // Cleared unconditionally, so the getters must not be used after this point.
            m_unmanaged = null;
            GC.KeepAlive(this);
            }
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose ([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]Boolean disposing)
            {
            if (disposing)
                {
                destructor();
                }
            else
                {
                // finalizer itself calls Dispose(true), so the false case also reaches destructor.
                finalizer();
                }
        }
        #endregion

        /// <summary>
        /// Fetches the string that specifies the file unit. 
        /// </summary>
        public string FileUnitString
        {
            get
            {
                // Copies the native null-terminated unit text into a new managed string.
                string managedReturnValue = (new System.String(_InteropMethods.getFileUnitString1(_InteropMethods.getImporterPreferences((NativeValue8K*)m_unmanaged))));
                GC.KeepAlive(this);
                return managedReturnValue;
            }
            }
        /// <summary>
        /// Fetches the file unit specification. 
        /// </summary>
        public FileUnit FileUnit
            {
            get
                {
                // Read from the importer preferences and cast by value to the managed FileUnit
                // enum.
                Bentley.TerrainModel.FileUnit managedReturnValue = _InteropMethods.getFileUnit1(_InteropMethods.getImporterPreferences((NativeValue8K*)m_unmanaged));
                GC.KeepAlive(this);
                return (FileUnit)managedReturnValue;
                }
            }
        /// <summary>
        /// Fetches the importer callback functions.
        /// </summary>
        public IImporterCallback Callback
            {
            get
                {
                // Returns the last assigned callback, or null.
                return m_callback;
                }
            set
                {
                m_callback = value;
                }
            }
        }
    }
