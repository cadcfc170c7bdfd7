using System;
using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Bentley.RalmeNo.GeometryModel.SDK;

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// A connection to the civil data of one DGN model (the active model, a model of the file or a reference attachment):
    /// the geometric models the civil engine keeps for it. The civil engine is native and cannot be had here, so the
    /// host's design files hold no civil model: none is found and none can be created.
    /// </summary>
    public class ConsensusConnection : IDisposable
    {
        private DgnModelRef m_modelRef;
        private bool m_disposed;

        /// <summary>
        /// Connects to the civil data of the model (or reference attachment).
        /// </summary>
        public ConsensusConnection(DgnModelRef modelRef)
        {
            if (null == modelRef)
                throw new ArgumentNullException("modelRef");
            m_modelRef = modelRef;
        }

        /// <summary>
        /// Connects to the civil data of the model.
        /// </summary>
        public ConsensusConnection(DgnModel model) : this((DgnModelRef)model)
        {
        }

        /// <summary>
        /// The model (or reference attachment) this connection is to.
        /// </summary>
        public DgnModelRef DgnModelRef
        {
            get
            {
                CheckNotDisposed();
                return m_modelRef;
            }
        }

        /// <summary>
        /// Every geometric model of the connection's model. The civil engine that keeps them is native; the host's
        /// design files hold none, so the list is empty.
        /// </summary>
        public GeometricModel[] GetAllGeometricModels()
        {
            CheckNotDisposed();
            return FindGeometricModels().ToArray();
        }

        /// <summary>
        /// The geometric model of the connection's model, or null when it has none.
        /// </summary>
        public GeometricModel GetActiveGeometricModel()
        {
            CheckNotDisposed();
            foreach (GeometricModel model in FindGeometricModels())
                return model;
            return null;
        }

        /// <summary>
        /// The geometric model of the connection's model; one is created only by the native civil engine, which cannot be
        /// had here, so without one this returns null.
        /// </summary>
        public GeometricModel GetOrCreateGeometricModel()
        {
            return GetActiveGeometricModel();
        }

        /// <summary>
        /// Ends the connection; it cannot be used afterwards.
        /// </summary>
        public void Dispose()
        {
            m_disposed = true;
            m_modelRef = null;
        }

        private List<GeometricModel> FindGeometricModels()
        {
            // The geometric models live in the native civil engine's store of the model; there is none here.
            return new List<GeometricModel>();
        }

        private void CheckNotDisposed()
        {
            if (m_disposed)
                throw new ObjectDisposedException(GetType().Name);
        }
    }
}
