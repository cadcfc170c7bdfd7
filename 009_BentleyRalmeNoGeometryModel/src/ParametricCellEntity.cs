/*
 * Cell entity whose geometry lives behind a ParametricCellElementProxy rather than on the entity
 * itself. The element constructor clones the caller's element into a
 * LightParametricCellElementHolder. The parameterless constructors leave the proxy unset until
 * AssignGeometryProxy supplies one. Every geometry accessor, Clone and Transform read through the
 * proxy, and two counters record touch calls.
 */
using System;

using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Cell entity that references a parametric cell element.
    /// </summary>
    public sealed class ParametricCellEntity : CellEntity
        {
        /// <summary>
        /// Null after the parameterless constructors until AssignGeometryProxy runs; CellElement,
        /// CellName, ParameterSetName, Clone and Transform all need it set.
        /// </summary>
        private ParametricCellElementProxy m_geometryProxy;
        /// <summary>
        /// Each counter grows by one per Touch or TouchForPersistenceOnly call; the properties let
        /// other code read and reset them.
        /// </summary>
        private int m_touchCount                = 0;
        private int m_touchForPersistenceOnlyCount = 0;

        private ParametricCellEntity (ParametricCellElement parametricCell) : base (assignNewSyncId: true)
            {
            // Stores a clone, so the holder does not share the caller's element instance.
            LightParametricCellElementHolder holder = new LightParametricCellElementHolder ((parametricCell.Clone () as ParametricCellElement));
            m_geometryProxy = holder;
            }

        private ParametricCellEntity () : base (assignNewSyncId: false)
            {
            }

        private ParametricCellEntity (bool assignNewSyncId) : base (assignNewSyncId: assignNewSyncId)
            {
            }

        internal static new ParametricCellEntity Create ()
            {
            return new ParametricCellEntity ();
            }

        internal void Dispose ()
            {
            // Null-conditional because entities built without an element have no proxy to dispose.
            m_geometryProxy?.Dispose ();
            }

        internal int TouchCount 
            { 
            get => m_touchCount;
            set => m_touchCount = value;
            }

        internal int TouchForPersistenceOnlyCount 
            { 
            get => m_touchForPersistenceOnlyCount;
            set => m_touchForPersistenceOnlyCount = value;
            }

        /// <summary>
        /// Prepares the ParametricCellEntity for Persistence (DWG/DGN) save
        /// </summary>
        public void Touch ()
            {
            m_touchCount++;
            }

        internal void TouchForPersistenceOnly ()
            {
            m_touchForPersistenceOnlyCount++;
            }
        internal static ParametricCellEntity Create (ParametricCellElement data)
            {
            ParametricCellEntity newInstance = new ParametricCellEntity (data);

            return newInstance;
            }

        public void AssignGeometry (ParametricCellElement pcelement)
            {
            }

        internal void AssignGeometryProxy (ParametricCellElementProxy geometryProxy)
            {
            // The incoming proxy takes its info from the current one before replacing it; on first
            // assignment there is nothing to copy.
            if  (m_geometryProxy != null)
                geometryProxy.TakeInfoFrom (m_geometryProxy);
            m_geometryProxy = geometryProxy;
            }

        /// <summary>
        ///     Type of the ApplicationSettings instance corresponding to this Entity.
        /// </summary>
        public override Type ApplicationFeatureDefinitionType 
            { 
            get { return typeof (Bentley.RalmeNo.GeometryModel.ContentManagement.GenericGraphicsObjectSettings); }
            }

        public override RalmeNo.Geometry.CellElement CellElement 
            { 
            get { return ParametricCellElement; }
            }

        public ParametricCellElement ParametricCellElement
            {
            get { return m_geometryProxy.GetGeometry (); }
            }

        public string CellName
            {
            get { return ParametricCellElement.ParametricCellName; }
            }

        public string ParameterSetName 
            {
            get 
                { 
                return ParametricCellElement.ParameterSetName; 
                }
            }

        internal  ParametricCellElementProxy ParametricCellElementProxy
            {
            get { return m_geometryProxy; }
            }

        /// <summary>
        /// Create a clone of ParametricCellEntity.
        /// </summary>
        /// <returns>A clone of this ParametricCellEntity</returns>
        public override CellEntity Clone ()
            {
            // Clones the current geometry and goes through the element constructor, which clones
            // it again into a new holder and assigns a new sync id.
            return new ParametricCellEntity ((m_geometryProxy.GetGeometry ().Clone () as ParametricCellElement));
            }

        /// <summary>
        /// Transforms this instance by this transform.
        /// </summary>
        /// <param name="transform">Transform matrix.</param>
        public override void Transform (GeometryNET.DTransform3d transform)
            {
            ParametricCellElement pc = m_geometryProxy.GetGeometry ();
            // The transformed result replaces the proxy's geometry; the entity keeps the same
            // proxy.
            m_geometryProxy.SetGeometry (pc.Transform (transform) as ParametricCellElement);
            }
        }
    }
