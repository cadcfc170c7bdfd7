/*
 * Base class for managed terrain exporters, holding a pointer to a native exporter wrapper and a
 * managed feature callback. A derived class attaches the native exporter through
 * SetTerrainExporter. After that, the unit properties read and write the native exporter
 * preferences, while Callback exists only on the managed side. Dispose destroys and frees the
 * native object once and clears the pointer, after which the unit properties must not be used.
 */
using System;
using Bentley.TerrainModel;
using Bentley.TerrainModelNET;
using Bentley.GeometryNET;

namespace Bentley.TerrainModelNET.Formats
    {
    /// <summary>Abstract class for implementations of terrain model exporter. Stores the callback functions to use during the export process.</summary>
    public abstract unsafe partial class TerrainExporter : IDisposable
        {       
        /// <summary>
        /// Owned native wrapper; every preference accessor casts it and passes it to the interop
        /// layer.
        /// </summary>
        internal _TerrainExporter_Unmanaged* m_unmanaged;
        /// <summary>
        /// Kept only in managed memory; nothing in this class passes it to native code.
        /// </summary>
        internal IFeatureInfoCallback m_callback = null;

        #region IDisposable Members

        /// <summary>
        /// Routes to the same cleanup path as the public Dispose.
        /// </summary>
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
            // The pointer is copied before it is checked, and the field is cleared afterwards
            // whether or not it was null.
            _TerrainExporter_Unmanaged* tmp = m_unmanaged;
            if (tmp != null)
                {
                // The native destructor runs before Delete releases the block it lives in.
                _InteropMethods.destructTerrainExporter(tmp);
                _InteropMethods.Delete(tmp, 16ul);
                }
            // Clearing the field makes any later Dispose skip the native calls.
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
                // For false, finalizer calls Dispose(true), so both branches end in destructor.
                finalizer();
                }
        }
        #endregion

        /// <summary>
        /// Derived classes call this to bind their native exporter into the wrapper; the unit
        /// properties then read the preferences through the bound exporter.
        /// </summary>
        protected void SetTerrainExporter (Bentley.TerrainModel.TerrainExporter* exporter)
            {
            _InteropMethods.SetTerrainExporter((NativeValue8J*)m_unmanaged, exporter);
            GC.KeepAlive(this);
            }

        /// <summary>
        /// Fetches the string that specifies the file unit. 
        /// </summary>
        public string FileUnitString
        {
            get
            {
                // new String copies the native null-terminated text, so the returned string does
                // not depend on native memory afterwards.
                string managedReturnValue = (new System.String(_InteropMethods.getFileUnitString2(_InteropMethods.getExporterPreferences((NativeValue8J*)m_unmanaged))));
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
                // The native preferences hold the unit; the value is cast to the managed FileUnit
                // enum by its underlying number.
                Bentley.TerrainModel.FileUnit managedReturnValue = _InteropMethods.getFileUnit2(_InteropMethods.getExporterPreferences((NativeValue8J*)m_unmanaged));
                GC.KeepAlive(this);
                return (FileUnit)managedReturnValue;
                }
            set
                {
                // The setter writes straight into the native preferences, so later reads through
                // either property see the new unit.
                _InteropMethods.setFileUnit2(_InteropMethods.getExporterPreferences((NativeValue8J*)m_unmanaged), (Bentley.TerrainModel.FileUnit)value);
                GC.KeepAlive(this);
                }
            }
        /// <summary>
        /// Fetches the callback function object.
        /// </summary>
        public IFeatureInfoCallback Callback
            {
            get
                {
                // Returns whatever was last assigned, or null if nothing was set.
                return m_callback;
                }
            set
                {
                m_callback = value;
                }
            }
        }
    }
