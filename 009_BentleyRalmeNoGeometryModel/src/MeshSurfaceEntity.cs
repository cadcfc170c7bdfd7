using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.GeometryModel.ContentManagement;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Solids;
using Bentley.GeometryNET;
using System;
using System.Collections;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel
    {
    #region MeshSurfaceEntity 

    /// <summary>
    /// A class representing a Mesh.
    /// </summary>
    public class MeshSurfaceEntity : SurfaceEntity
        {
              private MeshElementProxy m_geometryProxy = null;     
              private int m_touchCount = 0;
              private int m_touchForPersistenceOnlyCount = 0;

              private IList m_dtmPropertiesLink = new ArrayList();
              private double m_depth = 0.0;
              private bool m_isSubSurface;
              private MaterialSubtype m_materialSubtype;
              private IObjectHolder m_threedSpace = new ObjectHolder();
              private string m_description = "";
              private bool m_closed = false;
              private string m_startStation = "";
              private string m_endStation = "";

        #region Primary constructors

        /// <summary>
        /// This constructor will make a CLONE of the supplied Mesh and store it in the 
        /// internal structures. To assign the supplied Mesh to an entity without
        /// the costly clone operation - see the corresponding constructor. 
        /// </summary>
        /// <param name="mesh">
        /// The surface element from which a surface entity will be initialized.
        /// </param>
        protected MeshSurfaceEntity(MeshElement mesh)
            : base(true)
            {
                //Clone at the lighter, MeshElemntProxyLevel
                m_geometryProxy = new LightMeshElementHolder(mesh.Clone() as MeshElement);
            }

        private MeshSurfaceEntity ()
            : base(false)
        {
        }

        protected MeshSurfaceEntity(bool assignNewSyncId)
            : base(assignNewSyncId)
        {
        }

        internal static MeshSurfaceEntity Create()
        {
            return new MeshSurfaceEntity();
        }

        #endregion

        #region Standard persistence methods

        internal void Dispose()
        {
            if (m_geometryProxy != null)
                m_geometryProxy.Dispose();
        }

        #endregion

        #region Touch/Travel tracking methods and properties - maintained over travels

        /// <summary>
        /// Touch - count a modification of this entity.
        /// </summary>
        public void Touch()
        {
            m_touchCount++;
        }

        /// <summary>
        /// Internal only - count a modification of this entity that only matters for persistence.
        /// </summary>
        internal void TouchForPersistenceOnly()
        {
            m_touchForPersistenceOnlyCount++;
        }

        /// <summary>
        /// Number of Touch modifications for this object.
        /// </summary>
        internal int TouchCount
        {
            get { return m_touchCount; }
            set { m_touchCount = value; }
        }

        /// <summary>
        /// Number of TouchForPersistenceOnly modifications for this object.
        /// </summary>
        internal int TouchForPersistenceOnlyCount
        {
            get { return m_touchForPersistenceOnlyCount; }
            set { m_touchForPersistenceOnlyCount = value; }
        }

        #endregion  

        #region Internal Methods and Properties
        
        internal IObjectHolder ThreeDSpaceHolder
        {
            get { return m_threedSpace; }
            set { m_threedSpace = value; }
        }

        #endregion

        #region Public Methods & Properties

        internal static MeshSurfaceEntity Create(MeshElement data)
        {
            return new MeshSurfaceEntity(data);
        }

        /// <summary>
        /// Assigns the supplied Mesh to the existing entity - will 
        /// make a CLONE of the supplied Mesh.
        /// To assign the supplied Mesh to an entity without cloning see the
        /// corresponding method.
        /// </summary>
        /// <param name="mesh">
        /// The surface element that will be assigned to the surface entity.
        /// </param>
        public void AssignGeometry(MeshElement mesh)
        {
            AssignGeometryNoClone(mesh.Clone() as MeshElement);
        }

        /// <summary>
        /// Assigns the supplied Mesh to the existing entity. 
        /// This version will NOT MAKE A CLONE of the supplied Mesh
        /// and use that same object to get assigned to the entity.
        /// If a clone is needed see the corresponding method.
        /// </summary>
        /// <param name="mesh">
        /// The surface element that will be assigned to the surface entity.
        /// </param>
        internal void AssignGeometryNoClone(MeshElement mesh)
        {
            // The mesh is stored as given, so later changes by the caller show up in this entity;
            // this needs a geometry proxy to exist already.
            m_geometryProxy.SetGeometry(mesh);
        }

        internal void AssignGeometryProxy(MeshElementProxy geometryProxy)
        {
            // Info is carried over from the old proxy to the new one before it is replaced, so the
            // entity keeps it when the proxy changes.
            if (m_geometryProxy != null)
                geometryProxy.TakeInfoFrom(m_geometryProxy);

            m_geometryProxy = geometryProxy;
        }

        /// <summary>
        /// Transforms the surface in-place, given an input DTransform3d.
        /// </summary>
        /// <param name="transform">
        /// Transform by which to transform this surface.
        /// </param>
        public override void Transform(DTransform3d transform)
        {
            MeshElement geometry = m_geometryProxy.GetGeometry();
            // Transform returns a result that is stored back through the proxy, replacing the old
            // geometry rather than changing it in place.
            m_geometryProxy.SetGeometry(geometry.Transform(transform) as MeshElement);
        }      


        internal override IncrementalSurfaceClipper GetSurfaceClipper()
        {
            return new IncrementalMeshSurfaceClipper(this);
        }

        /// <summary>
        /// Gets the stored MeshElement, a CLONE of which has been copied into this MeshSurfaceEntity 
        /// at the time of construction or assignment.
        /// </summary>
        public MeshElement Surface
        {
            get { return m_geometryProxy.GetGeometry(); }
        }

        /// <summary>
        /// Gets the stored SurfaceElement, a CLONE of which has been copied into this MeshSurfaceEntity 
        /// at the time of construction or assignment. Same as Surface, but for convenience in generic techniques.
        /// </summary>
        public override SurfaceElement SurfaceElement
        {
            get { return Surface; }
        }

        internal MeshElementProxy MeshElementProxy
        {
            get { return m_geometryProxy; }
        }

        /// <summary>
        /// Clone the surface entity, including a copy of its internal geometry.
        /// </summary>
        /// <returns> A copy of the surface.</returns>
        public override SurfaceEntity Clone()
        {
            // The geometry is cloned here and Create clones it again, so the new entity never
            // shares a mesh with this one.
            MeshSurfaceEntity clone = Create(m_geometryProxy.GetGeometry().Clone() as MeshElement);
            // The geometric space is copied before CopyToClone, which then copies the remaining
            // base-class state onto the clone.
            clone.SetGeometricSpace(GeometricSpace);
            
            CopyToClone(clone);
           
            return clone;
        }

        public delegate void MeshFaceDelegate(DPoint3d[] facePoints , bool visible, object param);
        public void GetFaces(MeshFaceDelegate meshFaceCallback, object callBackParam)
        {
            GetMeshFaces(m_geometryProxy.GetGeometry().Polyface, meshFaceCallback, callBackParam);
        }

        private static void GetMeshFaces(PolyfaceHeader polyface,MeshFaceDelegate meshFaceCallback, object callBackParam)
        {
            // The second argument asks the visitor to load point indices, which
            // TryGetClientZeroBasedPointIndex needs below to read each corner's visibility bit.
            PolyfaceVisitor polyfaceVisitor = PolyfaceVisitor.Attach(polyface, true);
            // With a wrap of one, the first corner is repeated at the end, so a face with N
            // corners has N+1 points and the loops below run to cornerCount inclusive.
            polyfaceVisitor.NumberWrap = 1;
            polyfaceVisitor.Reset();
            while (polyfaceVisitor.AdvanceToNextFace())
            {
                int cornerCount = (int)(polyfaceVisitor.NumberEdgesThisFace());

                // copy the face points to the output array.
                List<DPoint3d> points = new List<DPoint3d>(polyfaceVisitor.Point);

                // Splits the wrapped corner loop into runs of corners sharing the same visibility
                // bit; each run starts where the previous one stopped.
                for (int i = 0, nextI; i <= cornerCount; i = nextI)
                {
                    int zeroBasedIndex;
                    bool facetBit;
                    polyfaceVisitor.TryGetClientZeroBasedPointIndex(i, out zeroBasedIndex, out facetBit);
                    List<DPoint3d> dpts = new List<DPoint3d>();
                    // Collects consecutive corners whose bit matches the run's first corner; the
                    // first differing corner closes the run's last edge and starts the next run.
                    for (nextI = i; nextI <= cornerCount; nextI++)
                    {
                        bool facetBit1;
                        polyfaceVisitor.TryGetClientZeroBasedPointIndex(nextI, out zeroBasedIndex, out facetBit1);
                        if (facetBit1 != facetBit)
                        {
                            dpts.Add(points[nextI]);
                            break;
                        }
                        
                        dpts.Add(points[nextI]);
                    }
                    // Only runs whose bit is set reach the callback, so the visible argument is
                    // always true; hidden runs are dropped.
                    if (facetBit)
                    {
                        meshFaceCallback(dpts.ToArray (), facetBit, callBackParam);
                    }
                }
            }
        }

        public override List<LinearEntity> GetBoundaries ()
        {
            List<LinearEntity> boundaryEntities = new List<LinearEntity> ();
        
            //  Boundaries are in order - outer boundary first, followed by holes.
            DPoint3d[][] linestrings = CivilPolyfaceHeader.GetTopologicalBoundaries (Surface.Polyface);
            // A null or empty result gives an empty list, never null.
            if ( ( null != linestrings) && (0 < linestrings.Length) )
            {
                foreach ( DPoint3d[] points in linestrings )
                {
                    // Each boundary becomes a closed 3D linear entity, in the order returned, with
                    // the outer boundary first.
                    ClosedLineString closedLS = new ClosedLineString(points);
                    LinearEntity3d linearEntity = LinearEntity3d.Create(closedLS, true);
                    boundaryEntities.Add(linearEntity);
                }
            }

            return boundaryEntities;
        }

        internal IList DTMPropertiesLink
        {
            get { return m_dtmPropertiesLink; }
            set { m_dtmPropertiesLink = value;}
        }

        public double Depth
        {
            get { return m_depth; }
            internal set { m_depth = value; }
        }

        public bool IsSubSurface
        {
            get { return m_isSubSurface; }
            internal set { m_isSubSurface = value; }
        }
        public string Description
        {
            get { return m_description; }
            set { m_description = value; }
        }
        public string StartStation
        {
            get { return m_startStation; }
            set { m_startStation = value; }    
        }
        public string EndStation
        {
            get { return m_endStation; }
            set { m_endStation = value; }
        }
        public MaterialSubtype MaterialPartSubtype
        {
            get { return m_materialSubtype; }
            set { m_materialSubtype = value; }
        }
        public bool IsClosed
        {
            get { return m_closed; }
            internal set { m_closed = value; }
        }

        /// <summary>
        /// Provided if a certain Object needs to inform us that it relies on Civil Handlers and that they need
        /// to be loaded before this file is processed or a mvc has been called
        /// </summary>
        /// <param name="value"></param>
        public void SetRequiresCivilHandler(bool value)
        {
            RequiresCivilHandler = value;
        }
        #endregion

        internal override void DoNotInheritFromSurfaceEntityInAnOutsideAssembly ()
        {
        }

        public override System.Type ApplicationFeatureDefinitionType
        {
            get {return typeof(MeshObjectSettings);}
        }

        internal class IncrementalMeshSurfaceClipper : IncrementalSurfaceClipper
          {
              private bool m_forceClosedMesh = false;
              private MeshSurfaceEntity m_surfaceEntity;
              private SurfaceElementResult m_currentClip = null;
              private SurfaceElementResult m_currentBoolean = null;

              public IncrementalMeshSurfaceClipper(MeshSurfaceEntity surfaceEntity)
              {
                  m_surfaceEntity = surfaceEntity;
              }

              internal bool ForceClosedBooleanMesh
              {
                  get
                  {
                      return m_forceClosedMesh;
                  }
                  set
                  {
                      m_forceClosedMesh = value;
                  }
              }
              public override void Clip(PolyfaceHeader punch, SurfaceEntityClippingMethod clipMethod, bool heal)
              {
                  bool inside;
                  if (clipMethod == SurfaceEntityClippingMethod.Internal)
                      inside = true;
                  else
                      inside = false;

                  // the first clip must be applied on the surface itself and not on a result previously stored - 
                  // because one would pile-up the clips - which is __not__ expected up to this moment.
                  if (m_currentClip == null ||
                      m_currentClip.GetElement() == null)
                      m_currentClip = m_surfaceEntity.m_geometryProxy.GetGeometry().GetClippedSurface(punch, inside, heal);
                  else
                  {
                      // clip the current result with the new punch.
                      SurfaceElementResult clip = m_currentClip.GetElement().GetClippedSurface(punch, inside, heal);
                      // A failed or null chained clip is ignored, so the previous successful
                      // result is kept.
                      if (clip != null && clip.GetStatus() == (Int32)SurfaceElementResult.SurfaceHelperResult.PerformedOK)
                          m_currentClip = clip;
                  }
              }

              public override void Boolean(SurfaceEntityNameSet meshEntSet, SurfaceEntityBooleanMethod booleanMethod)
              {
                  List<SurfaceEntity> meshes = new List<SurfaceEntity>();
                  foreach (object meshEnt in meshEntSet)
                  {
                      // Entries that are not mesh surfaces are dropped here; only mesh entities
                      // reach the list overload.
                      MeshSurfaceEntity mse = (SurfaceEntity)meshEnt as MeshSurfaceEntity;
                      if (mse != null)
                          meshes.Add(mse);
                  }
                  Boolean(meshes, booleanMethod);
              }

              public override void Boolean (List<SurfaceEntity> meshEntList, SurfaceEntityBooleanMethod booleanMethod)
              {
                  //We need to extract the polyface from each of the surface entities ( or from the m_currentBoolean, in a boolean chain)  
                  List<PolyfaceHeader> polyList = new List<PolyfaceHeader>();

                  foreach ( SurfaceEntity meshEnt in meshEntList)
                  {
                          // Non-mesh entries, entries without geometry and meshes without facets
                          // are skipped, so an empty list can still reach DoBoolean.
                          PolyfaceHeader poly = ((meshEnt as MeshSurfaceEntity)?.m_geometryProxy?.GetGeometry())?.Polyface;
                      if (poly != null && poly.HasFacets)
                          {
                              polyList.Add(poly);
                          }
                  }                           

                  MeshElement en = null;
                  // In a chain, the last boolean result is used; with no earlier boolean the
                  // entity's own geometry is used, even if a clip exists.
                  if (m_currentBoolean != null)
                  {
                      en = m_currentBoolean.GetElement() as MeshElement;
                  }
                  else
                          en = m_surfaceEntity.m_geometryProxy.GetGeometry();
  
                  //We need to extract the polyface from the base surface
                  // ... or from the last boolean - if it is chained.
                  PolyfaceHeader outputPolyface = null;
                  int status = 0;
                  try 
                  {
                      // Nothing runs when the base mesh has no facets, so status stays 0 and the
                      // last result is left unchanged.
                      if (en?.Polyface != null && en.Polyface.HasFacets)
                      {
                        // The BrepCutter assumes a triangulated mesh cut!
                        PolyfaceHeader polyface = en.Polyface.Clone (); // insure we don't change the model 
                        // The clone is triangulated so the model mesh itself keeps its original
                        // faces.
                        polyface.Triangulate();

                       status = MeshBooleanOperator.DoBoolean(out outputPolyface, polyface, polyList, booleanMethod, ForceClosedBooleanMesh);
                      }
                      
                }
                catch 
                {}

                  // Any exception is swallowed and leaves status at 0; only a positive status with
                  // output replaces the stored result.
                  if ( status > 0 &&  outputPolyface != null)
                  {
                         m_currentBoolean = new SurfaceElementResult(new MeshElement(outputPolyface), status);                      
                  }
              }

              public override SurfaceEntity GetBooleanSurfaceEntity ()
              {
                  if (m_currentBoolean != null && m_currentBoolean.GetElement () != null) 
                  {
                      // The constructor clones the result mesh, so the clipper's stored result is
                      // never shared with the new entity.
                      MeshSurfaceEntity meshSurface = new MeshSurfaceEntity (m_currentBoolean.GetElement () as MeshElement);
                      meshSurface.SetRepresentionOf (m_surfaceEntity);

                      return meshSurface;
                  } 
                  else
                      return null;
              }

              public override void AssignBooleanResultToSurfaceEntity ( SurfaceEntity surfaceEntity )
              {
                   if ( m_currentBoolean != null &&  m_currentBoolean.GetElement () != null ) 
                   {
                       (surfaceEntity as MeshSurfaceEntity).AssignGeometry (m_currentBoolean.GetElement () as MeshElement);
                       surfaceEntity.SetRepresentionOf (m_surfaceEntity);
                   }
               }

              public void AssignGeometryToSurfaceEntity ( SurfaceEntity surfaceEntity )
              {
                   if ( m_currentBoolean != null &&  m_currentBoolean.GetElement () != null ) 
                   {
                       (surfaceEntity as MeshSurfaceEntity).AssignGeometry (m_currentBoolean.GetElement () as MeshElement);
                   }
               }

             public override bool HasClip
              {
                  get { return m_currentClip != null && m_currentClip.GetElement () != null; }
              }
              public override int ClippingStatus
              {
                  // 0 means no clip has been tried yet; otherwise this is the status of the last
                  // stored clip.
                  get { return (m_currentClip != null) ? m_currentClip.GetStatus () : 0; }
              }
              public override SurfaceEntity GetClippedSurfaceEntity ()
              {
                  if (HasClip) 
                  {
                      MeshSurfaceEntity meshSurface = new MeshSurfaceEntity (m_currentClip.GetElement () as MeshElement);
                      meshSurface.SetRepresentionOf (m_surfaceEntity);

                      return meshSurface;
                  } 
                  else
                      return null;
              }
              public override void AssignResultToSurfaceEntity ( SurfaceEntity surfaceEntity )
              {
                  if ( HasClip ) 
                  {
                      (surfaceEntity as MeshSurfaceEntity).AssignGeometry (m_currentClip.GetElement () as MeshElement);
                      surfaceEntity.SetRepresentionOf (m_surfaceEntity);
                  }
              }
          }

    public enum MaterialSubtype
        {
            None,
            Replaced,
            RemovedAndReplaced,
            Removed
        }
          
       
    }
    #endregion
}
