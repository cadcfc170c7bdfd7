/*
 * Builds 3D geometric entities (points, point groups, DTM, mesh surface, solid, linear, generic
 * graphic and parametric cell entities) for a ThreeDSpace and registers them with the space and
 * its geometric model. Callers get a factory object from one of the Get...Factory methods. Each
 * factory is a private nested class that keeps a reference to this space, and sometimes a fixed
 * name and an IFeatureFactory, and forwards to a private Create method here. Most Create methods
 * build the entity through its type's static Create and then pass it to AddEntity. AddEntity may
 * record the entity under a given or generated name in one of the model's name sets, then hands it
 * to the base space and to any per-type lists that have been attached. The model and the default
 * DTM are reached through object holders, so the model holder must refer to a GeometricModel
 * before any name registration runs.
 */
using System;
using System.Collections.Generic;
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.ParametricCell;



namespace Bentley.RalmeNo.GeometryModel
    {

    /// <summary>
    /// A geometric space whose entities are named through the GeometricModel held in
    /// m_geometricModel. The nested factory classes below are the public way to create entities,
    /// because every Create method on the space itself is private.
    /// </summary>
    public class ThreeDSpace : GeometricSpace
        {
        /// <summary>
        /// Optional per-type lists that are filled as entities are added. They stay null until
        /// assigned through DTMEntityList, ScalableMeshEntityList or MeshSurfaceEntityList, and
        /// while a list is null the matching Add helper skips it.
        /// </summary>
        private System.Collections.IList m_dtmEntities;
        private System.Collections.IList m_scalableMeshEntities;
        private System.Collections.IList m_meshSurfaceEntities;

        // Privileged
        public IPointGroupFactory GetPointGroupFactory ()
            {
            // Returns a new factory on every call. Groups it makes go through CreatePointGroup
            // with no name and no feature factory, so only the member points and the group reach
            // AddEntity(element).
            return new PointGroupFactory (this);
            }

        // Privileged
        public IPointGroupFactory GetFeaturizedPointGroupFactory (string name, IFeatureFactory featureFactory)
            {
            // The returned object is used here as an IPointGroupFactory, so its groups are built
            // by CreateFeaturizedPointGroup with this name and feature factory. This constructor
            // checks neither argument for null, and a null name is passed on unchanged.
            return new FeaturizedPointEntity3dFactory (this, name, featureFactory);
            }

        // Privileged
        public IDTMEntityFactory GetDTMEntityFactory ()
            {
            // Unnamed DTM factory: every entity it creates is registered with
            // DefaultFeatureFactory.Instance and with no caller-given name.
            return new DTMEntityFactory (this);
            }


        public IDTMEntityFactory GetFeaturizedDTMEntityFactory (IFeatureFactory featureFactory)
            {
            // No name is stored here, so CreateDTMEntity takes the branch that calls
            // AddEntity(entity, factory) with a null name.
            return new FeaturizedDTMEntityFactory (this, featureFactory);
            }

        public IDTMEntityFactory GetFeaturizedDTMEntityFactory (string name, IFeatureFactory featureFactory)
            {
            // With a name stored, every DTM entity from this factory is registered under that same
            // name. Passing null here selects the unnamed branch instead, because the factory
            // tests m_name for null.
            return new FeaturizedDTMEntityFactory (this, name, featureFactory);
            }

        public IDTMEntityFactory GetFeaturizedDTMEntityFactory (string name)
            {
            // Works like the two-argument overload but uses the shared
            // DefaultFeatureFactory.Instance as the feature factory.
            return new FeaturizedDTMEntityFactory (this, name, DefaultFeatureFactory.Instance);
            }

        // Privileged
        public IMeshSurfaceEntityFactory GetMeshSurfaceEntityFactory ()
            {
            // Plain mesh surface factory. Its CreateNamedMeshSurfaceEntity is also what the
            // featurized mesh factory calls to name existing surfaces.
            return new MeshSurfaceEntityFactory (this);
            }

        // Privileged
        public IMeshSurfaceEntityFactory GetNamedFeaturizedMeshSurfaceEntityFactory (string name, IFeatureFactory featureFactory)
            {
            // Named mesh factory; if name is null, CreateMeshSurfaceEntity falls back to the
            // unnamed featurized path.
            return new FeaturizedMeshSurfaceEntityFactory (this, name, featureFactory);
            }

        // Privileged
        public ISolidEntityFactory GetSolidEntityFactory ()
            {
            // Plain solid factory. The featurized solid factory forwards CreateNamedSolidEntity
            // and CreateUnNamedSolidEntity to a new instance of this one.
            return new SolidEntityFactory (this);
            }

        // Privileged
        public ISolidEntityFactory GetNamedFeaturizedSolidEntityFactory (string name, IFeatureFactory featureFactory)
            {
            // Named solid factory. A null name makes CreateSolidEntity use the unnamed featurized
            // path, whose name is generated from the "3D-" prefix.
            return new FeaturizedSolidEntityFactory (this, name, featureFactory);
            }


        // Privileged
        public IGenericGraphicEntityFactory GetGenericGraphicEntityFactory ()
            {
            // Generic graphic entities are always registered with DefaultFeatureFactory.Instance
            // and no name; no featurized variant is offered for them.
            return new GenericGraphicEntityFactory (this);
            }


        // Privileged
        public IExtendedLinearEntity3dFactory GetLinearEntity3dFactory ()
            {
            // The one-argument CreateLinearEntity3d on this factory uses requiresCivilHandler true
            // and takeGeometryOwnership false.
            return new LinearEntity3dFactory (this);
            }

        public IExtendedLinearEntity3dFactory GetFeaturizedLinearEntity3dFactory (IFeatureFactory featureFactory)
            {
            // No name is stored, so linear entities from this factory take the unnamed path
            // through AddEntity.
            return new FeaturizedLinearEntity3dFactory (this, featureFactory);
            }

        public IExtendedLinearEntity3dFactory GetFeaturizedLinearEntity3dFactory ()
            {
            // Same as the overload above, with DefaultFeatureFactory.Instance as the feature
            // factory.
            return new FeaturizedLinearEntity3dFactory (this, DefaultFeatureFactory.Instance);
            }

        public IExtendedLinearEntity3dFactory GetFeaturizedLinearEntity3dFactory (string name, IFeatureFactory featureFactory)
            {
            // Every linear entity from this factory is registered under the same name; a null name
            // falls back to the unnamed path.
            return new FeaturizedLinearEntity3dFactory (this, name, featureFactory);
            }


        public IPointEntity3dFactory GetFeaturizedPointEntity3dFactory (IFeatureFactory featureFactory)
            {
            // This two-argument constructor throws ArgumentNullException when this space or
            // featureFactory is null, so a null feature factory fails here rather than at creation
            // time.
            return new FeaturizedPointEntity3dFactory (this, featureFactory);
            }

        public IPointEntity3dFactory GetFeaturizedPointEntity3dFactory (string name, IFeatureFactory featureFactory)
            {
            // Uses the three-argument constructor, which does no null checks, so a null
            // featureFactory is only detected later, if at all.
            return new FeaturizedPointEntity3dFactory (this, name, featureFactory);
            }

        // Privileged
        public IPointEntity3dFactory GetPointEntity3dFactory ()
            {
            // Points from this factory get DefaultFeatureFactory.Instance and no caller-given
            // name.
            return new PointEntity3dFactory (this);
            }

        public IPointEntity3dFactory GetFeaturizedPointEntity3dFactory ()
            {
            // Same as GetFeaturizedPointEntity3dFactory(featureFactory) with
            // DefaultFeatureFactory.Instance, which goes through the null-checking constructor.
            return new FeaturizedPointEntity3dFactory (this, DefaultFeatureFactory.Instance);
            }


        // Privileged
        public IParametricCellEntityFactory GetParametricCellEntityFactory ()
            {
            // Plain parametric cell factory. Its CreateNamedParametricCellEntity is reused by the
            // featurized cell factory.
            return new ParametricCellEntityFactory (this);
            }

        public IParametricCellEntityFactory GetNamedFeaturizedParametricCellEntityFactory (string name, IFeatureFactory featureFactory)
            {
            // Named cell factory; a null name makes CreateParametricCellEntity take the unnamed
            // featurized path.
            return new FeaturizedParametricCellEntityFactory (this, name, featureFactory);
            }


        /// <summary>
        /// Looks the name up in the model's linear name set; the as cast gives null when the stored
        /// object is not a LinearEntity3d.
        /// </summary>
        public LinearEntity3d GetLinearEntity3d (string name) {return this.GeometricModel.LinearEntityNameSet.Get (name) as LinearEntity3d;}
        /// <summary>
        /// Looks the name up in the point name set; the as cast gives null when the stored object
        /// is not a PointEntity3d.
        /// </summary>
        public PointEntity3d GetPointEntity3d (string name) {return this.GeometricModel.PointEntityNameSet.Get (name) as PointEntity3d; }
        

        #region Privileged Code
        /// <summary>
        /// The nested factories can call this space's private Create methods because a C# nested
        /// class can reach the private members of its enclosing type. Each one holds the space it
        /// was built with.
        /// </summary>
        private class DTMEntityFactory : IDTMEntityFactory
            {
            private ThreeDSpace m_threeDSpace;

            public DTMEntityFactory (ThreeDSpace threeDSpace)
                {
                this.m_threeDSpace = threeDSpace;
                }

            public DTMEntity CreateDTMEntity (DTM dtm)
                {
                // Delegates to CreateDTMEntity(dtm), which registers the entity with
                // DefaultFeatureFactory.Instance and no name.
                return m_threeDSpace.CreateDTMEntity (dtm);
                }
            }

        private class PointGroupFactory : IPointGroupFactory
            {
            private ThreeDSpace m_threeDSpace;

            public PointGroupFactory (ThreeDSpace threeDSpace)
                {
                this.m_threeDSpace = threeDSpace;
                }

            public PointGroup CreatePointGroup (DPoint3d[] points)
                {
                // Each point in the array becomes its own PointEntity3d added to the space; the
                // group itself is then added without a name.
                return m_threeDSpace.CreatePointGroup (points);
                }

            public PointGroup CreatePointGroup (IEnumerable<PointEntity3d> pointEntities)
                {
                // The given point entities are wrapped as they are and are not added to the space
                // again; only the new group is.
                return m_threeDSpace.CreatePointGroup (pointEntities);
                }
            }

        private class MeshSurfaceEntityFactory : IMeshSurfaceEntityFactory
            {
            private ThreeDSpace m_threeDSpace;

            public MeshSurfaceEntityFactory (ThreeDSpace threeDSpace)
                {
                this.m_threeDSpace = threeDSpace;
                }

            public MeshSurfaceEntity CreateMeshSurfaceEntity (MeshElement holder)
                {
                return m_threeDSpace.CreateMeshSurfaceEntity (holder);
                }

            /// <summary>
            /// Registers an already-created surface under name in SurfaceEntityNameSet, with no
            /// feature factory, and does not add it to the space again. The same instance is
            /// returned.
            /// </summary>
            public MeshSurfaceEntity CreateNamedMeshSurfaceEntity (string name, MeshSurfaceEntity existingSurface)
                {
                m_threeDSpace.GeometricModel.SurfaceEntityNameSet.Add (name, existingSurface);
                return existingSurface;
                }
            }

        private class SolidEntityFactory : ISolidEntityFactory
            {
            private ThreeDSpace m_threeDSpace;

            public SolidEntityFactory (ThreeDSpace threeDSpace)
                {
                this.m_threeDSpace = threeDSpace;
                }

            public SolidEntity CreateSolidEntity (SolidElement holder)
                {
                // Registers the solid with DefaultFeatureFactory.Instance through the unnamed
                // path, so a name is generated from the "3D-" prefix.
                return m_threeDSpace.CreateSolidEntity (holder);
                }

            public SolidEntity CreateUnNamedSolidEntity (SolidElement holder)
                {
                // Skips name registration entirely: the solid only goes through
                // AddEntity(element), that is base registration and the per-type lists.
                return m_threeDSpace.CreateUnNamedSolidEntity (holder);
                }

            public SolidEntity CreateNamedSolidEntity (string name, SolidEntity existingSolid)
                {
                // Only adds the existing solid to SolidEntityNameSet under name; the space
                // registration done when it was created is left as it is.
                m_threeDSpace.GeometricModel.SolidEntityNameSet.Add (name, existingSolid);
                return existingSolid;
                }
            }


        private class GenericGraphicEntityFactory : IGenericGraphicEntityFactory
            {
            private ThreeDSpace m_threeDSpace;

            public GenericGraphicEntityFactory (ThreeDSpace threeDSpace)
                {
                this.m_threeDSpace = threeDSpace;
                }

            public GenericGraphicEntity CreateEntity (GenericGeometricElement graphicElement)
                {
                // Generic graphic entities reach AddEntity with a null name and
                // DefaultFeatureFactory.Instance.
                return m_threeDSpace.CreateGenericGraphicEntity (graphicElement);
                }
            }


        private class LinearEntity3dFactory : IExtendedLinearEntity3dFactory, ILinearEntity3dFactory
            {
            private ThreeDSpace m_threeDSpace;

            public LinearEntity3dFactory (ThreeDSpace threeDSpace)
                {
                this.m_threeDSpace=threeDSpace;
                }

            public LinearEntity3d CreateLinearEntity3d (LinearElement element)
                {
                // Defaults used by the one-argument overload: the civil-handler flag is true and
                // geometry ownership is not taken.
                return CreateLinearEntity3d (element, true, false);
                }

            public LinearEntity3d CreateLinearEntity3d (LinearElement element, bool requiresCivilHandler, bool takeGeometryOwnership)
                {
                // The space's CreateLinearEntity3d registers with a null name, so the entity is
                // kept out of every name set if it is a LinearEntity.
                return m_threeDSpace.CreateLinearEntity3d (element, requiresCivilHandler,takeGeometryOwnership);
                }
            }

        /// <summary>
        /// Featurized factory state: m_name stays null when the two-argument constructor is used,
        /// and that null selects the unnamed creation path in CreateDTMEntity.
        /// </summary>
        private class FeaturizedDTMEntityFactory : IDTMEntityFactory
            {
            ThreeDSpace m_threeDSpace;
            IFeatureFactory m_featureFactory;
            string m_name;

            public FeaturizedDTMEntityFactory (ThreeDSpace threeDSpace, IFeatureFactory featureFactory)
                {
                this.m_threeDSpace = threeDSpace;
                this.m_featureFactory=featureFactory;
                }

            public FeaturizedDTMEntityFactory (ThreeDSpace threeDSpace, string name, IFeatureFactory featureFactory)
                {
                this.m_threeDSpace = threeDSpace;
                this.m_featureFactory = featureFactory;
                this.m_name = name;
                }

            public DTMEntity CreateDTMEntity (DTM dtm)
                {
                // Null name: the entity goes through AddEntity(entity, factory), which passes a
                // null name on to the name-assignment logic.
                if (m_name==null)
                    return m_threeDSpace.CreateFeaturizedDTMEntity (dtm, m_featureFactory);
                // The named overload throws ArgumentNullException if m_featureFactory is null,
                // because neither constructor checks it.
                return m_threeDSpace.CreateFeaturizedDTMEntity (m_name, dtm, m_featureFactory);
                }
            }

        private class FeaturizedMeshSurfaceEntityFactory : IMeshSurfaceEntityFactory
            {
            ThreeDSpace m_threeDSpace;
            IFeatureFactory m_featureFactory;
            string m_name;

            public FeaturizedMeshSurfaceEntityFactory (ThreeDSpace threeDSpace, IFeatureFactory featureFactory)
                {
                this.m_threeDSpace=threeDSpace;
                this.m_featureFactory=featureFactory;
                }

            public FeaturizedMeshSurfaceEntityFactory (ThreeDSpace threeDSpace, string name, IFeatureFactory featureFactory)
                {
                this.m_threeDSpace=threeDSpace;
                this.m_featureFactory=featureFactory;
                this.m_name=name;
                }

            public MeshSurfaceEntity CreateMeshSurfaceEntity (MeshElement holder)
                {
                // Chooses the unnamed or named creation path from the stored name, in the same way
                // as the DTM factory.
                if (m_name == null)
                    return m_threeDSpace.CreateFeaturizedMeshSurfaceEntity (holder, m_featureFactory);
                return m_threeDSpace.CreateFeaturizedMeshSurfaceEntity (m_name, holder, m_featureFactory);
                }

            public MeshSurfaceEntity CreateNamedMeshSurfaceEntity (string name, MeshSurfaceEntity existingSurface)
                {
                // Naming an existing surface ignores this factory's name and feature factory. It
                // goes through a new plain mesh factory, so the surface lands in
                // SurfaceEntityNameSet with the given name only.
                return m_threeDSpace.GetMeshSurfaceEntityFactory().CreateNamedMeshSurfaceEntity (name, existingSurface);
                }
            }

        private class FeaturizedSolidEntityFactory : ISolidEntityFactory
            {
            ThreeDSpace m_threeDSpace;
            IFeatureFactory m_featureFactory;
            string m_name;

            public FeaturizedSolidEntityFactory (ThreeDSpace threeDSpace, IFeatureFactory featureFactory)
                {
                this.m_threeDSpace=threeDSpace;
                this.m_featureFactory=featureFactory;
                }

            public FeaturizedSolidEntityFactory (ThreeDSpace threeDSpace, string name, IFeatureFactory featureFactory)
                {
                this.m_threeDSpace=threeDSpace;
                this.m_featureFactory=featureFactory;
                this.m_name=name;
                }

            public SolidEntity CreateSolidEntity (SolidElement holder)
                {
                if (m_name == null)
                    return m_threeDSpace.CreateFeaturizedSolidEntity (holder, m_featureFactory);
                // The named path throws ArgumentNullException on a null feature factory; the
                // unnamed path does the same.
                return m_threeDSpace.CreateFeaturizedSolidEntity (m_name, holder, m_featureFactory);
                }

            public SolidEntity CreateNamedSolidEntity (string name, SolidEntity existingSurface)
                {
                // Delegates to the plain factory, so the stored name and feature factory play no
                // part in naming an existing solid.
                return m_threeDSpace.GetSolidEntityFactory().CreateNamedSolidEntity (name, existingSurface);
                }

            public SolidEntity CreateUnNamedSolidEntity (SolidElement holder)
                {
                // Also delegates to the plain factory: the solid is added to the space with no
                // name and no feature factory.
                return m_threeDSpace.GetSolidEntityFactory().CreateUnNamedSolidEntity (holder);
                }
            }



        private class FeaturizedLinearEntity3dFactory : IExtendedLinearEntity3dFactory, ILinearEntity3dFactory
            {
            ThreeDSpace m_threeDSpace;
            IFeatureFactory m_featureFactory;
            string m_name;

            public FeaturizedLinearEntity3dFactory (ThreeDSpace threeDSpace, IFeatureFactory featureFactory)
                {
                this.m_threeDSpace=threeDSpace;
                this.m_featureFactory=featureFactory;
                }

            public FeaturizedLinearEntity3dFactory (ThreeDSpace threeDSpace, string name, IFeatureFactory featureFactory)
                {
                this.m_threeDSpace=threeDSpace;
                this.m_featureFactory=featureFactory;
                this.m_name=name;
                }

            public LinearEntity3d CreateLinearEntity3d (LinearElement element)
                {
                // Same defaults as the plain linear factory: requiresCivilHandler true and
                // takeGeometryOwnership false.
                return CreateLinearEntity3d (element, true, false);
                }

            public LinearEntity3d CreateLinearEntity3d (LinearElement element, bool requiresCivilHandler, bool takeGeometryOwnership)
                {
                // With no stored name, AddEntity gets a null name. If the entity is a LinearEntity
                // it is then kept out of every name set, unlike points, surfaces, solids and
                // cells, which get a generated name.
                if (m_name==null)
                    return m_threeDSpace.CreateFeaturizedLinearEntity3d (element, m_featureFactory, requiresCivilHandler, takeGeometryOwnership);
                return m_threeDSpace.CreateFeaturizedLinearEntity3d (m_name, element, m_featureFactory, requiresCivilHandler, takeGeometryOwnership);
                }
            }

        private class FeaturizedPointEntity3dFactory : IPointEntity3dFactory, IPointGroupFactory
            {
            ThreeDSpace m_threeDSpace;
            IFeatureFactory m_featureFactory;
            string m_name;

            public FeaturizedPointEntity3dFactory (ThreeDSpace threeDSpace, IFeatureFactory featureFactory)
                {
                // The exception reports "model" as the parameter name for threeDSpace.
                if (threeDSpace == null)
                    {
                    throw new System.ArgumentNullException ("model");
                    }
                if (featureFactory == null)
                    {
                    throw new System.ArgumentNullException ("featureFactory");
                    }

                this.m_threeDSpace=threeDSpace;
                this.m_featureFactory=featureFactory;
                }

            /// <summary>
            /// This constructor checks none of its arguments, so a null space fails only when a
            /// Create method is called.
            /// </summary>
            public FeaturizedPointEntity3dFactory (ThreeDSpace threeDSpace, string name, IFeatureFactory featureFactory)
                {
                this.m_threeDSpace=threeDSpace;
                this.m_featureFactory=featureFactory;
                this.m_name=name;
                }

            public PointEntity3d CreatePointEntity3d (DPoint3d point)
                {
                // A null stored name sends the point through the unnamed featurized path;
                // otherwise every point from this factory is registered under the same name.
                if (m_name==null)
                    return m_threeDSpace.CreateFeaturizedPointEntity3d (point, m_featureFactory);
                return m_threeDSpace.CreateFeaturizedPointEntity3d (m_name, point, m_featureFactory);
                }


            public PointGroup CreatePointGroup (DPoint3d [] points)
                {
                // Unlike CreatePointEntity3d, the group methods do not branch on m_name; a null
                // name is passed straight to AddEntity.
                return m_threeDSpace.CreateFeaturizedPointGroup (m_name, points, m_featureFactory);
                }

            public PointGroup CreatePointGroup (IEnumerable<PointEntity3d> pointEntities)
                {
                return m_threeDSpace.CreateFeaturizedPointGroup (m_name, pointEntities, m_featureFactory);
                }
            }

        private class PointEntity3dFactory : IPointEntity3dFactory
            {
            ThreeDSpace m_threeDSpace;

            public PointEntity3dFactory (ThreeDSpace threeDSpace)
                {
                this.m_threeDSpace=threeDSpace;
                }

            public PointEntity3d CreatePointEntity3d (DPoint3d point)
                {
                return m_threeDSpace.CreatePointEntity3d (point);
                }
            }

            /// <summary>
            /// Plain parametric cell factory; naming an existing cell only touches
            /// CellEntityNameSet.
            /// </summary>
            private class ParametricCellEntityFactory : IParametricCellEntityFactory
                {
                private ThreeDSpace m_threeDSpace;

                public ParametricCellEntityFactory (ThreeDSpace threeDSpace)
                    {
                    this.m_threeDSpace = threeDSpace;
                    }

                public ParametricCellEntity CreateNamedParametricCellEntity (string name, ParametricCellEntity existingPCelement)
                    {
                    // Adds the existing cell to CellEntityNameSet under name, with no feature
                    // factory; the cell is not added to the space again.
                    m_threeDSpace.GeometricModel.CellEntityNameSet.Add (name, existingPCelement);
                    return existingPCelement;
                    }

                public ParametricCellEntity CreateParametricCellEntity (ParametricCellElement holder)
                    {
                    // New cells are registered with DefaultFeatureFactory.Instance through the
                    // unnamed path.
                    return m_threeDSpace.CreateParametricCellEntity (holder);
                    }
                }

            private class FeaturizedParametricCellEntityFactory : IParametricCellEntityFactory
                {
                ThreeDSpace m_threeDSpace;
                IFeatureFactory m_featureFactory;
                string m_name;

                public FeaturizedParametricCellEntityFactory (ThreeDSpace threeDSpace, IFeatureFactory featureFactory)
                    {
                    this.m_threeDSpace = threeDSpace;
                    this.m_featureFactory = featureFactory;
                    }

                public FeaturizedParametricCellEntityFactory (ThreeDSpace threeDSpace, string name, IFeatureFactory featureFactory)
                    {
                    this.m_threeDSpace = threeDSpace;
                    this.m_featureFactory = featureFactory;
                    this.m_name = name;
                    }

                public ParametricCellEntity CreateNamedParametricCellEntity (string name, ParametricCellEntity existingPCelement)
                    {
                    // Delegates to a new plain cell factory, so this factory's name and feature
                    // factory are not used for existing cells.
                    return m_threeDSpace.GetParametricCellEntityFactory().CreateNamedParametricCellEntity (name, existingPCelement);
                    }

                public ParametricCellEntity CreateParametricCellEntity (ParametricCellElement PCelement)
                    {
                    // Chooses the unnamed or named featurized path from the stored name; both
                    // throw ArgumentNullException when the feature factory is null.
                    if (m_name==null)
                        return m_threeDSpace.CreateFeaturizedParametricCellEntity (PCelement, m_featureFactory);
                    return m_threeDSpace.CreateFeaturizedParametricCellEntity (m_name, PCelement, m_featureFactory);

                    }
                }

            /// <summary>
            /// Builds a DTMEntity with no terrain argument and registers it under the required name
            /// with the given feature factory.
            /// </summary>
            private DTMEntity CreateFeaturizedDTMEntity (string name, IFeatureFactory factory)
                {
                if (name == null)
                    {
                    throw new System.ArgumentNullException ("name");
                    }
                if (factory == null)
                    {
                    throw new System.ArgumentNullException ("factory");
                    }

                var entity = DTMEntity.Create ();

                AddEntity (name, entity, factory);

                return entity;
                }


            /// <summary>
            /// Same checks as above, but the entity is built from the supplied DTM. The name is
            /// validated before anything is created, so a null name creates nothing.
            /// </summary>
            private DTMEntity CreateFeaturizedDTMEntity (string name, DTM dtm, IFeatureFactory factory)
                {
                if (name == null)
                    {
                    throw new System.ArgumentNullException ("name");
                    }
                if (factory == null)
                    {
                    throw new System.ArgumentNullException ("factory");
                    }

                var entity = DTMEntity.Create (dtm);

                AddEntity (name, entity, factory);

                return entity;
                }


            /// <summary>
            /// Unnamed variant: only the feature factory is required, and the name is filled in, if
            /// at all, by AddEntity.
            /// </summary>
            private DTMEntity CreateFeaturizedDTMEntity (DTM dtm, IFeatureFactory factory)
                {
                if (factory == null)
                    {
                    throw new System.ArgumentNullException ("factory");
                    }

                var entity = DTMEntity.Create (dtm);

                AddEntity (entity, factory);

                return entity;
                }


            /// <summary>
            /// Empty DTM entity registered under the required name with the default feature
            /// factory.
            /// </summary>
            private DTMEntity CreateFeaturizedDTMEntity (string name)
                {
                if (name == null)
                    {
                    throw new System.ArgumentNullException ("name");
                    }

                var entity = DTMEntity.Create ();

                AddEntity (name, entity, DefaultFeatureFactory.Instance);

                return entity;
                }


            /// <summary>
            /// No checks here: the entity is built from dtm and registered unnamed with
            /// DefaultFeatureFactory.Instance.
            /// </summary>
            private DTMEntity CreateDTMEntity (DTM dtm)
                {
                var entity = DTMEntity.Create (dtm);

                AddEntity (entity, DefaultFeatureFactory.Instance);

                return entity;
                }

            /// <summary>
            /// Each point becomes its own PointEntity3d passed to AddEntity(element) alone, so
            /// member points get no name and no feature factory. The list follows the input order.
            /// An empty array gives a group built from an empty list, and a null array makes the
            /// foreach throw NullReferenceException.
            /// </summary>
            private void CreatePointGroup (DPoint3d [] points, out PointGroup element)
                {
                IList<PointEntity3d> pointEntities = new List<PointEntity3d> ();

                foreach (DPoint3d p in points)
                    {
                    var entity = PointEntity3d.Create (p);

                    AddEntity (entity);

                    pointEntities.Add (entity);
                    }

                // The group is built from the collected member list; the out parameter hands it
                // back to the caller, which decides how to register it.
                element = PointGroup.Create (pointEntities);
                }

            private PointGroup CreateFeaturizedPointGroup (string name, DPoint3d [] points, IFeatureFactory factory)
                {
                PointGroup element;

                // Members are created and added to the space first; only after that is the group
                // registered under the name.
                CreatePointGroup (points, out element);

                AddEntity (name, element, factory);

                // After registration, each member is marked as a representation of the group. This
                // runs over element.PointEntities rather than the local list.
                foreach (PointEntity3d entity in element.PointEntities)
                    entity.SetRepresentionOf (element);

                return element;
                }

            private PointGroup CreateFeaturizedPointGroup (string name, IEnumerable<PointEntity3d> pointEntities, IFeatureFactory factory)
                {
                // The given members are used as they are and are not added to the space here; only
                // the group is registered, and then each member is linked back to it.
                var element = PointGroup.Create (pointEntities);

                AddEntity (name, element, factory);

                foreach (PointEntity3d entity in element.PointEntities)
                    entity.SetRepresentionOf (element);

                return element;
                }

            private PointGroup CreatePointGroup (DPoint3d [] points)
                {
                PointGroup element;

                // Member points are added by the helper; the group is then added with
                // AddEntity(element), with no name or feature factory.
                CreatePointGroup (points, out element);

                AddEntity (element);

                return element;
                }

            private PointGroup CreatePointGroup (IEnumerable<PointEntity3d> pointEntities)
                {
                // Only the new group is added to the space; the supplied point entities are
                // assumed to be registered already.
                var element = PointGroup.Create (pointEntities);

                AddEntity (element);

                return element;
                }

            /// <summary>
            /// Named DTM built from dtm and registered with DefaultFeatureFactory.Instance; a null
            /// name throws before the entity is built.
            /// </summary>
            private DTMEntity CreateFeaturizedDTMEntity (string name, DTM dtm)
                {
                if (name == null)
                    {
                    throw new System.ArgumentNullException ("name");
                    }

                var entity = DTMEntity.Create (dtm);

                AddEntity (name, entity, DefaultFeatureFactory.Instance);

                return entity;
                }

            //  Hidden methods
            private DTMEntity CreateDTMEntity ()
                {
                // Empty DTM entity added through AddEntity(element) alone, with no name set and no
                // feature factory.
                var entity = DTMEntity.Create ();

                AddEntity (entity);

                return entity;
                }

            /// <summary>
            /// Both arguments are checked before the entity is created, so a failed check leaves
            /// the space unchanged.
            /// </summary>
            private MeshSurfaceEntity CreateFeaturizedMeshSurfaceEntity (string name, MeshElement holder, IFeatureFactory factory)
                {
                if (name == null)
                    {
                    throw new System.ArgumentNullException ("name");
                    }
                if (factory == null)
                    {
                    throw new System.ArgumentNullException ("factory");
                    }

                // The mesh entity is built from holder; whether holder may be null depends on
                // MeshSurfaceEntity.Create.
                var entity = MeshSurfaceEntity.Create (holder);

                AddEntity (name, entity, factory);

                return entity;
                }


            /// <summary>
            /// Unnamed featurized mesh surface; a null factory throws before anything is created.
            /// </summary>
            private MeshSurfaceEntity CreateFeaturizedMeshSurfaceEntity (MeshElement holder, IFeatureFactory factory)
                {
                if (factory == null)
                    {
                    throw new System.ArgumentNullException ("factory");
                    }

                // Registered with a null name, so if the entity matches the surface branch of
                // AddEntity it gets a name generated from the "3D-" prefix.
                var entity = MeshSurfaceEntity.Create (holder);

                AddEntity (entity, factory);

                return entity;
                }




            //  Hidden methods
            private MeshSurfaceEntity CreateMeshSurfaceEntity (MeshElement holder)
                {
                // Registered with DefaultFeatureFactory.Instance through the unnamed path.
                var entity = MeshSurfaceEntity.Create (holder);

                AddEntity (entity, DefaultFeatureFactory.Instance);

                return entity;
                }

            //  Hidden methods
            private MeshSurfaceEntity CreateFeaturizedMeshSurfaceEntity (string name, MeshElement holder)
                {
                // Named mesh surface with the default feature factory; a null name throws before
                // creation.
                if (name == null)
                    {
                    throw new System.ArgumentNullException ("name");
                    }

                var entity = MeshSurfaceEntity.Create (holder);

                AddEntity (name, entity, DefaultFeatureFactory.Instance);

                return entity;
                }

            /// <summary>
            /// Name and factory are validated before SolidEntity.Create runs, so bad input creates
            /// no entity.
            /// </summary>
            private SolidEntity CreateFeaturizedSolidEntity (string name, SolidElement holder, IFeatureFactory factory)
                {
                if (name == null)
                    {
                    throw new System.ArgumentNullException ("name");
                    }
                if (factory == null)
                    {
                    throw new System.ArgumentNullException ("factory");
                    }

                var entity = SolidEntity.Create (holder);

                AddEntity (name, entity, factory);

                return entity;
                }


            /// <summary>
            /// Unnamed featurized solid; if the solid matches the solid branch of AddEntity, its
            /// name comes from SolidEntityNameSet.GetNextAvailableName.
            /// </summary>
            private SolidEntity CreateFeaturizedSolidEntity (SolidElement holder, IFeatureFactory factory)
                {
                if (factory == null)
                    {
                    throw new System.ArgumentNullException ("factory");
                    }

                var entity = SolidEntity.Create (holder);

                AddEntity (entity, factory);

                return entity;
                }




            //  Hidden methods
            private SolidEntity CreateSolidEntity (SolidElement holder)
                {
                // Same as the unnamed featurized path but with DefaultFeatureFactory.Instance.
                var entity = SolidEntity.Create (holder);

                AddEntity (entity, DefaultFeatureFactory.Instance);

                return entity;
                }


            /// <summary>
            /// Bypasses the name sets altogether: the solid reaches only AddEntity(element), so it
            /// is not registered with any feature factory.
            /// </summary>
            private SolidEntity CreateUnNamedSolidEntity (SolidElement holder)
                {
                var entity = SolidEntity.Create (holder);

                AddEntity (entity);

                return entity;
                }

            //  Hidden methods
            private SolidEntity CreateFeaturizedSolidEntity (string name, SolidElement holder)
                {
                // Named solid with the default feature factory; a null name throws
                // ArgumentNullException.
                if (name == null)
                    {
                    throw new System.ArgumentNullException ("name");
                    }

                var entity = SolidEntity.Create (holder);

                AddEntity (name, entity, DefaultFeatureFactory.Instance);

                return entity;
                }


            private GenericGraphicEntity CreateGenericGraphicEntity (GenericGeometricElement graphicElement)
                {
                // Generic graphic entities reach AddEntity with a null name; they get a name set
                // entry only if they match one of its type branches.
                var entity = GenericGraphicEntity.Create (graphicElement);

                AddEntity (entity, DefaultFeatureFactory.Instance);

                return entity;
                }

            /// <summary>
            /// Named featurized linear entity. Name and factory are checked first; then the entity
            /// is built, registered, and given its civil-handler flag.
            /// </summary>
            private LinearEntity3d CreateFeaturizedLinearEntity3d (string name, LinearElement element, IFeatureFactory factory,bool requiresCivilHandler, bool takeGeometryOwnership)
                {
                if (name == null)
                    {
                    throw new System.ArgumentNullException ("name");
                    }
                if (factory == null)
                    {
                    throw new System.ArgumentNullException ("factory");
                    }

                // takeGeometryOwnership is handed to LinearEntity3d.Create; this space does not
                // act on it otherwise.
                var entity = LinearEntity3d.Create (element, takeGeometryOwnership);

                AddEntity (name, entity, factory);

                // The civil-handler flag is set after registration, so it is not yet set while the
                // name set handles the entity.
                entity.SetRequiresCivilHandler (requiresCivilHandler);

                return entity;
                }

            /// <summary>
            /// Unnamed featurized linear entity. Because the name passed on is null, a LinearEntity
            /// here is added to the space but to no name set.
            /// </summary>
            private LinearEntity3d CreateFeaturizedLinearEntity3d (LinearElement element, IFeatureFactory factory, bool requiresCivilHandler, bool takeGeometryOwnership)
                {
                if (factory == null)
                    {
                    throw new System.ArgumentNullException ("factory");
                    }

                var entity = LinearEntity3d.Create (element, takeGeometryOwnership);

                AddEntity (entity, factory);

                entity.SetRequiresCivilHandler (requiresCivilHandler);

                return entity;
                }

            /// <summary>
            /// Plain linear creation used by LinearEntity3dFactory, with the same order: build,
            /// register unnamed with the default feature factory, then set the flag.
            /// </summary>
            private LinearEntity3d CreateLinearEntity3d (LinearElement element, bool requiresCivilHandler, bool takeGeometryOwnership)
                {
                var entity = LinearEntity3d.Create (element, takeGeometryOwnership);
                AddEntity (entity, DefaultFeatureFactory.Instance);
                entity.SetRequiresCivilHandler (requiresCivilHandler);

                return entity;
                }

            /// <summary>
            /// Named linear entity with the default feature factory; only the name is checked.
            /// </summary>
            private LinearEntity3d CreateFeaturizedLinearEntity3d (string name, LinearElement element, bool requiresCivilHandler, bool takeGeometryOwnership)
                {
                if (name == null)
                    {
                    throw new System.ArgumentNullException ("name");
                    }

                var entity = LinearEntity3d.Create (element, takeGeometryOwnership);
                AddEntity (name, entity, DefaultFeatureFactory.Instance);
                entity.SetRequiresCivilHandler (requiresCivilHandler);
                return entity;
                }

            /// <summary>
            /// Unnamed linear entity with DefaultFeatureFactory.Instance, and no argument checks.
            /// </summary>
            private LinearEntity3d CreateFeaturizedLinearEntity3d (LinearElement element, bool requiresCivilHandler, bool takeGeometryOwnership)
                {
                var entity = LinearEntity3d.Create (element, takeGeometryOwnership);
                AddEntity (entity, DefaultFeatureFactory.Instance);
                entity.SetRequiresCivilHandler (requiresCivilHandler);

                return entity;
                }

            /// <summary>
            /// No null checks: a null name goes to AddEntity, which generates one from the "3D-"
            /// prefix if the entity takes the point branch.
            /// </summary>
            private PointEntity3d CreateFeaturizedPointEntity3d (string name, DPoint3d coordinates, IFeatureFactory factory)
                {
                var entity = PointEntity3d.Create (coordinates);
                AddEntity (name, entity, factory);
                return entity;
                }

            /// <summary>
            /// Named point with DefaultFeatureFactory.Instance; the name is not checked for null.
            /// </summary>
            private PointEntity3d CreateFeaturizedPointEntity3d (string name, DPoint3d coordinates)
                {
                var entity = PointEntity3d.Create (coordinates);
                AddEntity (name, entity, DefaultFeatureFactory.Instance);
                return entity;
                }

            /// <summary>
            /// Unnamed point with the default feature factory.
            /// </summary>
            private PointEntity3d CreateFeaturizedPointEntity3d (DPoint3d coordinates)
                {
                var entity = PointEntity3d.Create (coordinates);

                AddEntity (entity, DefaultFeatureFactory.Instance);

                return entity;
                }

            /// <summary>
            /// Unnamed point with the caller's feature factory, which is not checked for null here.
            /// </summary>
            private PointEntity3d CreateFeaturizedPointEntity3d (DPoint3d coordinates, IFeatureFactory factory)
                {
                var entity = PointEntity3d.Create (coordinates);

                AddEntity (entity, factory);

                return entity;
                }

            //  Hidden methods
            private PointEntity3d CreatePointEntity3d (DPoint3d coordinates)
                {
                // Used by PointEntity3dFactory: the point is built from coordinates and registered
                // unnamed with DefaultFeatureFactory.Instance.
                var entity = PointEntity3d.Create (coordinates);
                AddEntity (entity, DefaultFeatureFactory.Instance);
                return entity;
                }

            private ParametricCellEntity CreateParametricCellEntity (ParametricCellElement holder)
                {
                // Cell entity registered unnamed with the default feature factory; a name comes
                // from CellEntityNameSet if the cell branch of AddEntity is taken.
                var entity = ParametricCellEntity.Create (holder);

                AddEntity (entity, DefaultFeatureFactory.Instance);

                return entity;
                }


            /// <summary>
            /// Both arguments are validated before ParametricCellEntity.Create runs.
            /// </summary>
            private ParametricCellEntity CreateFeaturizedParametricCellEntity (string name, ParametricCellElement holder, IFeatureFactory factory)
                {
                if (name == null)
                    {
                    throw new System.ArgumentNullException ("name");
                    }
                if (factory == null)
                    {
                    throw new System.ArgumentNullException ("factory");
                    }

                var entity = ParametricCellEntity.Create (holder);

                AddEntity (name, entity, factory);

                return entity;
                }

            /// <summary>
            /// Unnamed featurized cell; only the factory is required.
            /// </summary>
            private ParametricCellEntity CreateFeaturizedParametricCellEntity (ParametricCellElement holder, IFeatureFactory factory)
                {
                if (factory == null)
                    {
                    throw new System.ArgumentNullException ("factory");
                    }

                var entity = ParametricCellEntity.Create (holder);

                AddEntity (entity, factory);

                return entity;
                }

            /// <summary>
            /// Thin pass-throughs to the GeometricEntity AddEntity overloads, with the same naming
            /// and registration rules.
            /// </summary>
            private void AddFeaturizedElement (string name, GeometricEntity element, IFeatureFactory factory)
                {
                AddEntity (name, element, factory);
                }

            private void AddFeaturizedElement (GeometricEntity element, IFeatureFactory factory)
                {
                AddEntity (element, factory);
                }


            /// <summary>
            /// Appends only when a mesh surface list has been attached through
            /// MeshSurfaceEntityList.
            /// </summary>
            private void AddMeshSurfaceEntity (MeshSurfaceEntity entity)
                {
                if (m_meshSurfaceEntities != null)
                    m_meshSurfaceEntities.Add (entity);
                }

            /// <summary>
            /// Appends only when a DTM list has been attached through DTMEntityList.
            /// </summary>
            private void AddDTMEntity (DTMEntity entity)
                {
                if (m_dtmEntities != null)
                    m_dtmEntities.Add (entity);
                }

            /// <summary>
            /// Appends only when a scalable mesh list has been attached through
            /// ScalableMeshEntityList.
            /// </summary>
            private void AddScalableMashEntity (ScalableMeshEntity entity)
                {
                if (m_scalableMeshEntities != null)
                    m_scalableMeshEntities.Add (entity);
                }

            /// <summary>
            /// Final step of every GeometricEntity registration path, and the only step for the
            /// unnamed paths that skip the name sets.
            /// </summary>
            protected override void AddEntity (GeometricEntity element)
                {
                // The base registration runs first. The entity is then added to at most one
                // per-type list, picked by an else-if chain that tests DTMEntity, then
                // MeshSurfaceEntity, then ScalableMeshEntity, so a type matching more than one is
                // recorded only in the first.
                base.AddEntity (element);

                {
                DTMEntity entity = element as DTMEntity;

                if (entity!=null)
                    AddDTMEntity (entity);
                else
                    {
                    MeshSurfaceEntity entity2 = element as MeshSurfaceEntity;

                    if (entity2!=null)
                        AddMeshSurfaceEntity (entity2);
                    else
                        {
                        ScalableMeshEntity entity3 = element as ScalableMeshEntity;

                        if (entity3!=null)
                            AddScalableMashEntity (entity3);
                        }
                    }
                }
                }

            #endregion Privileged Code

        ///   <summary>
        ///   Return a reference to the space's geometric model
        ///   </summary>
        public override GeometricModel GeometricModel
            {
            get
                {
                // The explicit cast throws InvalidCastException if the holder refers to something
                // other than a GeometricModel. A null reference comes back as null, and every name
                // registration then fails with NullReferenceException.
                return (GeometricModel)this.m_geometricModel.ObjectReference;
                }
            }

        /// <summary>
        ///   Default terrain model. Can be null.
        /// </summary>
        public SurfaceEntity DefaultDTMEntity
            {
            get
                {
                // The as cast returns null when no default is set or when the held object is not a
                // SurfaceEntity.
                return this.m_defaultDTM.ObjectReference as SurfaceEntity;
                }
            }

        /// <summary>
        ///   Set surface to be default terrain model. Can remove default terrain reference by passing null.
        /// </summary>
        /// <param name="surfaceEntity">New default surface. Can pass null.</param>
        public void SetDefaultDTMEntity (SurfaceEntity surfaceEntity)
            {
            // Writes through the holder rather than replacing it, so anyone else holding the same
            // holder sees the change.
            this.m_defaultDTM.ObjectReference = surfaceEntity;
            }


        /// <summary>
        /// Protected, so outside code in the assembly creates instances through Create.
        /// </summary>
        protected ThreeDSpace ()
            {
            }

        /// <summary>
        /// Returns a space whose holders are the fresh ones from the field initializers and whose
        /// per-type lists are all null.
        /// </summary>
        internal static ThreeDSpace Create ()
            {
            return new ThreeDSpace ();
            }

        /// <summary>
        /// Currently does nothing; the holders and lists are set through the internal properties
        /// below.
        /// </summary>
        internal void Initialize ()
            {
            }

        /// <summary>
        /// The setter replaces the holder object itself, not its reference; the holder from the
        /// field initializer is dropped.
        /// </summary>
        internal Bentley.RalmeNo.Objects.IObjectHolder GeometricModelHolder
            {
            get
                {
                return this.m_geometricModel;
                }
            set
                {
                this.m_geometricModel = value;
                }
            }

        /// <summary>
        /// Replacing the holder changes what DefaultDTMEntity reads and where SetDefaultDTMEntity
        /// writes.
        /// </summary>
        internal IObjectHolder DefaultDTMHolder
            {
            get
                {
                return m_defaultDTM;
                }
            set
                {
                m_defaultDTM = value;
                }
            }

        /// <summary>
        /// Assigning a list turns on collection of DTM entities added from then on; entities added
        /// before it was set are not added to it afterwards.
        /// </summary>
        internal System.Collections.IList DTMEntityList
            {
            get
                {
                return m_dtmEntities;
                }
            set
                {
                m_dtmEntities = value;
                }
            }

        /// <summary>
        /// Same rule for scalable mesh entities: only entities added while a list is attached are
        /// collected.
        /// </summary>
        internal System.Collections.IList ScalableMeshEntityList
            {
            get
                {
                return m_scalableMeshEntities;
                }
            set
                {
                m_scalableMeshEntities = value;
                }
            }

        /// <summary>
        /// Same rule for mesh surface entities collected by AddMeshSurfaceEntity.
        /// </summary>
        internal System.Collections.IList MeshSurfaceEntityList
            {
            get
                {
                return m_meshSurfaceEntities;
                }
            set
                {
                m_meshSurfaceEntities = value;
                }
            }

        public override GeometricSpaceType GeometricSpaceType
            {
            get
                {
                // Constant type tag for this space.
                return RalmeNo.GeometryModel.GeometricSpaceType.ThreeDSpace;
                }
            }

        /// <summary>
        /// Registration for GeometricComponent arguments. A null element is ignored, and a null
        /// name is replaced with one from GeometricComponentNameSet using the "3D-" prefix. Unlike
        /// the GeometricEntity overload, it never calls AddEntity(element), so the component goes
        /// only into the name set.
        /// </summary>
        private void AddEntity (string name, GeometricComponent element, IFeatureFactory featureFactory)
            {
            string prefix = "3D-";
            if (element!=null)
                {
                if (name==null)
                    {
                    // The null passed as the second argument of GetNextAvailableName is the same
                    // in every call in this file.
                    name = GeometricModel.GeometricComponentNameSet.GetNextAvailableName (prefix, null);
                    }

                GeometricModel.GeometricComponentNameSet.Add (name, element, featureFactory);
                }
            }

        /// <summary>
        /// Main registration: may put the entity into one type-specific name set, then always
        /// passes it on to AddEntity(element).
        /// </summary>
        private void AddEntity (string name, GeometricEntity element, IFeatureFactory featureFactory)
            {

            // Each as cast yields null when the element is not of that type, so at most one of the
            // branches below is taken.
            PointFeaturizedEntity pointFeatEntity = element as PointFeaturizedEntity;
            LinearEntity linearEntity = element as LinearEntity;
            SurfaceEntity surfaceEntity = element as SurfaceEntity;
            SolidEntity solidEntity = element as SolidEntity;
            ParametricCellEntity cellEntity = element as ParametricCellEntity;

            string prefix = "3D-";
            // This lets everything through except a LinearEntity with a null name. Linear entities
            // are never given a generated name, so an unnamed one stays out of every name set.
            // Example: CreateLinearEntity3d(element) arrives here with a null name and skips the
            // block, reaching only AddEntity(element).
            if (name != null || !(linearEntity != null))
                {
                // Branches are tested in this order and only the first match is used. An entity of
                // none of these types is still added to the space below but to no name set.
                if (pointFeatEntity != null)
                    {
                    if (name==null)
                        {
                        name = GeometricModel.PointEntityNameSet.GetNextAvailableName (prefix, null);
                        }
                    GeometricModel.PointEntityNameSet.Add (name, pointFeatEntity, featureFactory);
                    }
                else if (linearEntity!=null)
                    {
                    // By the guard above, name is never null when this line runs.
                    GeometricModel.LinearEntityNameSet.Add (name, linearEntity, featureFactory);
                    }
                else if (surfaceEntity!=null)
                    {
                    if (name == null)
                        {
                        // An unnamed surface gets the next free name for the "3D-" prefix from the
                        // surface name set.
                        name = GeometricModel.SurfaceEntityNameSet.GetNextAvailableName (prefix, null);
                        }
                    GeometricModel.SurfaceEntityNameSet.Add (name, surfaceEntity, featureFactory);
                    }
                else if (solidEntity != null)
                    {
                    if (name==null)
                        {
                        // An unnamed solid gets the next free name from the solid name set.
                        name = GeometricModel.SolidEntityNameSet.GetNextAvailableName (prefix, null);
                        }
                    GeometricModel.SolidEntityNameSet.Add (name, solidEntity, featureFactory);
                    }
                else if (cellEntity != null)
                    {
                    if (name == null)
                        {
                        // An unnamed cell gets the next free name from the cell name set.
                        name = GeometricModel.CellEntityNameSet.GetNextAvailableName (prefix, null);
                        }
                    GeometricModel.CellEntityNameSet.Add (name, cellEntity, featureFactory);
                    }
                }

            // Runs for every entity, named or not, so the base space and the per-type lists see it
            // even when no name set took it.
            AddEntity (element);
            }


        /// <summary>
        /// Unnamed registration. Example: CreateSolidEntity(holder) comes here, then with a null
        /// name reaches the solid branch, takes a generated name from SolidEntityNameSet, and
        /// finally reaches AddEntity(element).
        /// </summary>
        private void AddEntity (GeometricEntity element, IFeatureFactory featureFactory)
            {
            AddEntity (null, element, featureFactory);
            }

        /// <summary>
        /// Registers an existing linear entity rather than creating one. name may be null, in which
        /// case the entity is kept out of the name sets if it is a LinearEntity. The civil-handler
        /// flag is set after registration, in the same order as the Create paths.
        /// </summary>
        public LinearEntity3d CreateFeaturizedLinearEntity3dFromLinearEntity3d (string name, LinearEntity3d linearEntity3d, bool requiresCivilHandler, IFeatureFactory factory)
            {
            if (linearEntity3d == null)
                {
                throw new System.ArgumentNullException ("linearEntity3d");
                }

            if (factory == null)
                {
                throw new System.ArgumentNullException ("factory");
                }

            AddEntity (name, linearEntity3d, factory);
            linearEntity3d.SetRequiresCivilHandler (requiresCivilHandler);

            return linearEntity3d;
            }

        /// <summary>
        /// Registers an existing point entity. A null name is replaced by a generated one if the
        /// point takes the PointFeaturizedEntity branch.
        /// </summary>
        public PointEntity3d CreateFeaturizedPointEntity3dFromPointEntity3d (string name, PointEntity3d pointEntity3d, IFeatureFactory factory)
            {
            if (pointEntity3d == null)
                {
                throw new System.ArgumentNullException ("pointEntity3d");
                }

            if (factory == null)
                {
                throw new System.ArgumentNullException ("factory");
                }

            AddEntity (name, pointEntity3d, factory);
            return pointEntity3d;
            }

        /// <summary>
        /// Registers an existing DTM entity under name, or with a generated name when it matches a
        /// name-set branch, and also adds it to the DTM list if one is attached.
        /// </summary>
        public DTMEntity CreateFeaturizedDTMEntityFromDTMEntity3d (string name, DTMEntity dtmEntity, IFeatureFactory factory)
            {
            if (dtmEntity == null)
                {
                throw new System.ArgumentNullException ("dtmEntity");
                }

            if (factory == null)
                {

                throw new System.ArgumentNullException ("factory");
                }
            AddEntity (name, dtmEntity, factory);
            return dtmEntity;
            }

        /// <summary>
        /// Registers an existing mesh surface, which also reaches the mesh surface list, if
        /// attached, through AddEntity(element).
        /// </summary>
        public MeshSurfaceEntity CreateFeaturizedMeshSurfaceEntityFromMeshSurfaceEntity (string name, MeshSurfaceEntity meshEntity, IFeatureFactory factory)
            {
            if (meshEntity == null)
                {
                throw new System.ArgumentNullException ("meshEntity");
                }

            if (factory == null)
                {

                throw new System.ArgumentNullException ("factory");
                }
            AddEntity (name, meshEntity, factory);
            return meshEntity;
            }


        public Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Corridor CreateFeaturizedCorridorFromCorridor (string name, Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Corridor corridor, IFeatureFactory factory)
            {
            if (corridor == null)
                {
                throw new System.ArgumentNullException ("corridor");
                }

            if (factory == null)
                {
                throw new System.ArgumentNullException ("factory");
                }
            // C# overload resolution picks the AddEntity overload from corridor's static type, so
            // whether it goes to a type-specific name set or to GeometricComponentNameSet depends
            // on its base classes.
            AddEntity (name, corridor, factory);
            return corridor;
            }

        public DTMMeshComponent CreateFeaturizedDTMMeshComponentFromDTMMeshComponent (string name,
            DTMMeshComponent surfaceTemplate, IFeatureFactory factory)
            {
            if (surfaceTemplate == null)
                {
                throw new System.ArgumentNullException ("DTMMeshComponent");
                }

            if (factory == null)
                {

                throw new System.ArgumentNullException ("factory");
                }
            // As with the corridor, which AddEntity overload handles the component is decided by
            // DTMMeshComponent's static type.
            AddEntity (name, surfaceTemplate, factory);
            return surfaceTemplate;

            }



        /// <summary>
        /// Each space starts with its own empty holders. GeometricModel and DefaultDTMEntity read
        /// through them, and the internal holder properties can swap them out.
        /// </summary>
        private IObjectHolder m_geometricModel = new ObjectHolder ();
        private IObjectHolder m_defaultDTM = new ObjectHolder ();

        }
    }
