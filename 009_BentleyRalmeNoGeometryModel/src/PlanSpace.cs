using System.Collections.Generic;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using System;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.GeometryModel.SuperElevation;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// This class represents the adjusted horizontal view of a terrain (its plan view).   This view shows geometry that was drawn by the user 
    /// in plan space, including linear entities, such as design alignments, and point entities.   These entities are geometric constructions, which 
    /// means they are temporary and transient. This abstraction is used by the end-user for graphical editing. It cannot be serialized and is never 
    /// stored in an alignment project file.
    /// </summary>
    public class PlanSpace : TwoDSpace
    {
        #region private fields
        private IObjectHolder m_linearElement2dInPlanSet = new ObjectHolder();
        private IObjectHolder m_pointElement2dSet = new ObjectHolder();
        private IObjectHolder m_importedEntities = new ObjectHolder();
        /// <summary>
        /// GeometricModel is read from this holder, and the cast yields null while it is empty.
        /// </summary>
        private IObjectHolder m_geometricModel = new ObjectHolder();
        #endregion
        #region constructor
        /// <summary>
        /// Creates a default <see cref="PlanSpace"/>.
        /// </summary>
        protected PlanSpace() { }

        /// <summary>
        /// ImportedEntities stays empty until Initialize runs.
        /// </summary>
        internal static PlanSpace Create()
        {
            return new PlanSpace();
        }
        #endregion
        #region internal properties - Iobject Holders
        internal IObjectHolder LinearEntity2dInPlanSetHolder
        {
            get { return m_linearElement2dInPlanSet; }
            set { m_linearElement2dInPlanSet = value; }
        }

        internal IObjectHolder PointEntity2dSetHolder
        {
            get
            {
                return m_pointElement2dSet;
            }
            set
            {
                m_pointElement2dSet = value;
            }
        }

        internal IObjectHolder ImportedEntitiesHolder
        {
            get
            {
                return m_importedEntities;
            }
            set
            {
                m_importedEntities = value;
            }
        }

        internal IObjectHolder GeometricModelHolder
        {
            get
            {
                return m_geometricModel;
            }
            set
            {
                m_geometricModel = value;
            }
        }
        #endregion

        #region IPointEntity2dFactory
        /// <summary>
        /// Gets a point entity 2d factory that creates featurized point entity 2d
        /// </summary>
        /// <param name="name"></param>
        /// <param name="featureFactory"></param>
        /// <returns></returns>
        public IPointEntity2dFactory GetFeaturizedPointEntity2dFactory(string name, IFeatureFactory featureFactory)
        {
            // The same name is passed for every point this factory creates.
            return new FeaturizedPointEntity2dFactory(this, name, featureFactory);
        }    

        /// <summary>
        /// Gets a <see cref="IPointOrderedListFactory"/> that can be used to create point 
        /// list in Plan Space.
        /// </summary>
        /// <returns></returns>
        public IPointOrderedListFactory GetPointOrderedListFactory()
        {
            // Points made through this factory's CreatePointEntity2d get auto-numbered names,
            // while points in ordered lists are added without names.
            return new PointEntity2dInPlanFactory(this);
        }

        /// <summary>
        /// Gets a <see cref="IPointOrderedListFactory"/> that can be used to create featurized point 
        /// list in Plan Space.
        /// </summary>
        /// <returns></returns>
        public IPointOrderedListFactory GetFeaturizedPointOrderedListFactory(string name, IFeatureFactory featureFactory)
        {
            return new FeaturizedPointEntity2dFactory(this, name, featureFactory);
        }    
        #endregion

        #region ILinearEntityFactory

        /// <summary>
        /// Gets the factory class for creating <see cref="LinearEntity2d"/> in <see cref="PlanSpace"/> of this
        /// <see cref="GeometricModel"/>. (Deprecated You should use GetLinearEntity2dInPlanFactory instead.)
        /// </summary>
        /// <returns></returns>
        public override ILinearEntity2dFactory GetLinearEntity2dFactory()
        {
			// Same result as GetLinearEntity2dInPlanFactory, with the chord-defined flag true.
			return new LinearEntity2dInPlanFactory(this);
        }

    
        /// <summary>
        /// Gets a <see cref="ILinearEntity2dFactory"/>  that can be used to create 
        /// All <see cref="LinearEntity2d"/> in <see cref="PlanSpace"/> of this <see cref="GeometricModel"/>.
        /// </summary>
        /// <returns></returns>
        public ILinearEntity2dFactory GetLinearEntity2dInPlanFactory()
        {
            return new LinearEntity2dInPlanFactory(this);
        }       

        /// <summary>
        /// Gets a <see cref="ILinearEntity2dFactory"/>  that can be used to create 
        /// All <see cref="LinearEntity2d"/> in <see cref="PlanSpace"/> of this <see cref="GeometricModel"/>
        /// in which assignChordDefinedFlag is set to false.
        /// </summary>
        /// <returns></returns>
        public ILinearEntity2dFactory GetImportedLinearEntity2dInPlanFactory()
        {
            // The only difference from GetLinearEntity2dInPlanFactory is the chord-defined flag,
            // which is false here.
            return new LinearEntity2dInPlanFactory(this, false);
        } 

        /// <summary>
        /// Gets a <see cref="ILinearEntity2dFactory"/>  that can be used to create 
        /// Featurized<see cref="LinearEntity2d"/> in <see cref="PlanSpace"/> of this <see cref="GeometricModel"/>.
        /// </summary>
        /// <returns></returns>
        public ILinearEntity2dFactory GetFeaturizedLinearEntity2dInPlanFactory(string name, IFeatureFactory featureFactory)
        {
            return new FeaturizedLinearEntity2dInPlanFactory(this, name, featureFactory);
        }
        /// <summary>
        /// Gets a <see cref="ILinearEntity2dFactory"/>  that can be used to create 
        /// Featurized<see cref="LinearEntity2d"/> in <see cref="PlanSpace"/> of this <see cref="GeometricModel"/>
        /// in which assignChordDefinedFlag is set to false.
        /// </summary>
        /// <returns></returns>
        public ILinearEntity2dFactory GetImportedFeaturizedLinearEntity2dInPlanFactory(string name, IFeatureFactory featureFactory)
        {
            return new FeaturizedLinearEntity2dInPlanFactory(this, name,false, featureFactory);
        }
        #endregion        

        #region IPointEntity2dFactory

        /// <summary>
        /// Gets a factory that can be used to create <see cref="PointEntity2d"/>.
        /// </summary>
        /// <returns></returns>
        public override IPointEntity2dFactory GetPointEntity2dFactory()
        {
            return new PointEntity2dFactory(this);
        }

        /// <summary>
        /// Gets a factory that can be used to create <see cref="PointEntity2dInPlan"/> in Plan Space.
        /// </summary>
        /// <returns></returns>
        public IPointEntity2dFactory GetPointEntity2dInPlanFactory()
        {
            return new PointEntity2dInPlanFactory(this);
        }
        #endregion

        #region IConstrainedPointEntity2dFactory

        /// <summary>
        /// Returns the factory that creates <see cref="ConstrainedPointEntity2d"/>s contained in this <see cref="PlanSpace"/>
        /// </summary>
        /// <returns></returns>
        public override IConstrainedPointEntity2dFactory GetConstrainedPointEntity2dFactory()
        {
            return new ConstrainedPointEntity2dFactory(this);
        }
        #endregion

        #region Public members

        /// <summary>
        /// Gets the linear entity in the plan space with the given name.
        /// </summary>
        /// <param name="name">The name to search by</param>
        /// <returns>The linear entity found in linear entity name set owned by this plan space. 
        /// If not found, returns null</returns>
        public LinearEntity2dInPlan GetLinearEntity2dInPlan(string name)
        {
            // Returns null both when the name is unknown and when that name belongs to an entity
            // of another type.
            return GeometricModel.LinearEntityNameSet.Get(name) as LinearEntity2dInPlan;
        }

        /// <summary>
        /// Gets the point entity in the plan space with the given name.
        /// </summary>
        /// <param name="name">The name to search by</param>
        /// <returns>The point entity found in point entity name set owned by this plan space. 
        /// If not found, returns null</returns>
        public PointEntity2d GetPointEntity2d(string name)
        {
            return GeometricModel.PointEntityNameSet.Get(name) as PointEntity2d;
        }
        #endregion

        #region  internal/Private members

        #region _Create methods for Factory based on Name and feature factory

      /// <summary>
      /// Creates a featurized LinearEntity2dInPlan.
      /// </summary>
      /// <param name="name">The name - maybe null</param>
      /// <param name="linearElement">The linear element</param>
      /// <param name="factory">The feature factory</param>
      /// <returns>The LinearEntity2dInPlan</returns>
      private LinearEntity2dInPlan CreateFeaturizedLinearEntity2dInPlan(string name, LinearElement linearElement, bool assignChordDefinedFlag, IFeatureFactory factory)
      {
        // Arguments are checked before creation, so bad input leaves nothing created or
        // registered.
        if(linearElement==null) 
          throw new ArgumentNullException("linearElement");
        if(factory==null) 
          throw new ArgumentNullException("factory");
       
        LinearEntity2dInPlan linearEntity2dInPlan = LinearEntity2dInPlan.Create(linearElement, assignChordDefinedFlag);
        AddEntity(name,linearEntity2dInPlan,factory);
        return linearEntity2dInPlan;
      }

      /// <summary>
      /// Gets no name and no feature; only the space back-reference is set.
      /// </summary>
      private LinearEntity2dInPlan CreateLinearEntity2dInPlan(LinearElement linearElement, bool assignChordDefinedFlag)
      {
          LinearEntity2dInPlan linearEntity2dInPlan = LinearEntity2dInPlan.Create(linearElement, assignChordDefinedFlag);
          AddEntity(linearEntity2dInPlan);
          return linearEntity2dInPlan;

      }

      /// <summary>
      /// Creates a featurized PointEntity2dInPlan.
      /// </summary>
      /// <param name="name">The name - maybe null</param>
      /// <param name="coordinates">The coordinates of the point</param>
      /// <param name="factory">The feature factory</param>
      /// <returns>The PointEntity2dInPlan</returns>
      private PointEntity2dInPlan CreateFeaturizedPointEntity2dInPlan(string name, DPoint3d coordinates, IFeatureFactory factory)
      {
        // No argument checks here, unlike the linear variant; name and factory pass straight to
        // AddEntity.
        PointEntity2dInPlan pointEntity2dInPlan = PointEntity2dInPlan.Create(coordinates);
        AddEntity(name,pointEntity2dInPlan,factory);
        return pointEntity2dInPlan;
      }

        /// <summary>
        /// The points get only the space back-reference: no names and no features.
        /// </summary>
        private void CreatePointOrderedList(IEnumerable<DPoint3d> points, out PointOrderedList element)
        {
            IList<PointEntity2dInPlan> pointEntities = new List<PointEntity2dInPlan>();
            foreach (DPoint3d point in points)
            {
                PointEntity2dInPlan pointEntity2dInPlan = PointEntity2dInPlan.Create(point);
                AddEntity(pointEntity2dInPlan);
                pointEntities.Add(pointEntity2dInPlan);
            }
            element = PointOrderedList.Create(pointEntities);
        }

        /// <summary>
        /// With a non-empty listName, each point is named by asking the point name set for the next
        /// free name derived from "listName:1". With a null or empty listName, the null name makes
        /// AddEntity number the point automatically.
        /// </summary>
        private void CreatePointOrderedList(string listName, IEnumerable<DPoint3d> points, out PointOrderedList element)
        {
            IList<PointEntity2dInPlan> pointEntities = new List<PointEntity2dInPlan>();
            foreach (DPoint3d point in points)
            {
                PointEntity2dInPlan pointEntity2dInPlan = PointEntity2dInPlan.Create(point);

                string name = null;
                if (!string.IsNullOrEmpty(listName))
                {
                    name = this.GeometricModel.PointEntityNameSet.GetNextAvailableName(String.Join(":", new string[] { listName, "1" }));
                }

                AddEntity(name, pointEntity2dInPlan, DefaultFeatureFactory.Instance);
                pointEntities.Add(pointEntity2dInPlan);
            }
            element = PointOrderedList.Create(pointEntities);
        }

        private PointOrderedList CreatePointOrderedList(IEnumerable<DPoint3d> points)
        {
            PointOrderedList element;
            CreatePointOrderedList(points, out element);
            AddEntity(element);
            return element;
        }

        private PointOrderedList CreateFeaturizedPointOrderedList(string name, IEnumerable<DPoint3d> points, IFeatureFactory factory)
        {
            PointOrderedList element;

            // Points are registered before the list, so the list's own name is requested after its
            // points are named.
            CreatePointOrderedList(name, points, out element);

            AddEntity(name, element, factory);
            return element;
        }

        private PointEntity2d CreatePointEntity2d(DPoint3d coordinates)
        {
            PointEntity2d pointEntity2d = PointEntity2d.Create(coordinates);
            // Marked InternalConstruction and added without a name.
            pointEntity2d.GeometryClass = GeometryClass.InternalConstruction;
            AddEntity(pointEntity2d);
            return pointEntity2d;
        }

        /// <summary>
        /// Creates a PointEntity2dInPlan
        /// </summary>
        /// <param name="coordinates"></param>
        /// <returns></returns>
        private PointEntity2dInPlan CreatePointEntity2dInPlan(DPoint3d coordinates)
        {
            PointEntity2dInPlan pointEntity2dInPlan = PointEntity2dInPlan.Create(coordinates);
            // A null name makes AddEntity assign the next free point name based on "1".
            AddEntity(null, pointEntity2dInPlan, DefaultFeatureFactory.Instance);
            return pointEntity2dInPlan;
        }

        /// <summary>
        /// Creates a constrained point 
        /// </summary>
        /// <param name="tag"></param>
        /// <param name="owner"></param>
        /// <param name="baseelement"></param>
        /// <param name="pointElement"></param>
        /// <param name="geometry"></param>
        /// <returns></returns>
        internal ConstrainedPointEntity2d CreateConstrainedPointEntity2d(int tag, BaseConstrainedPointOwnerRule owner,
                                                        LinearEntity2d baseelement,
                                                        DPoint3d pointElement, bool geometry)
        {
            // Constrained points only get the space back-reference; they are never entered in a
            // name set.
            ConstrainedPointEntity2d result = ConstrainedPointEntity2d.Create(tag, owner, baseelement, pointElement, geometry);

            AddEntity(result);

            return result;
        }

        /// <summary>
        /// Creates a constrained point 
        /// </summary>
        /// <param name="tag"></param>
        /// <param name="owner"></param>
        /// <param name="baseelement"></param>
        /// <param name="pointElement"></param>
        /// <param name="geometry"></param>
        /// <returns></returns>
        internal ConstrainedPointEntity2d CreateConstrainedPointEntity2d(int tag, BaseConstrainedPointOwnerRule owner,
                                                        LinearEntity2d baseelement,
                                                        DPoint3d pointElement, bool geometry, 
                                                        DistanceAlongParameter distAlong)
        {
            ConstrainedPointEntity2d result = ConstrainedPointEntity2d.Create(tag, owner, baseelement, pointElement, geometry, distAlong);

            AddEntity(result);

            return result;
        }

        /// <summary>
        /// Creates a constrained point 
        /// </summary>
        /// <param name="tag"></param>
        /// <param name="owner"></param>
        /// <param name="baseelement"></param>
        /// <param name="pntOn"></param>
        /// <returns></returns>
        public ConstrainedPointEntity2d CreateConstrainedPointEntity2d(int tag, BaseConstrainedPointOwnerRule owner,
                                                      LinearEntity2d baseelement,
                                                      LinearPoint pntOn)
        {
            ConstrainedPointEntity2d result = ConstrainedPointEntity2d.Create(tag, owner, baseelement, pntOn);

            AddEntity(result);

            return result;
        }
        #endregion
        #region  internalInitializers
        internal void Initialize()
        {
            // Must run before ImportedEntities is read, otherwise that property returns null.
            m_importedEntities.ObjectReference = ImportedEntities.Create();
        }
        #endregion

        #region internal/Private properties

        /// <summary>
        /// Gets the collection of entities that were imported from mdlobjects.
        /// </summary>
        public ImportedEntities ImportedEntities
        {
            get
            {
                return (ImportedEntities)m_importedEntities.ObjectReference;
            }
        }

        /// <summary>
        /// gets the GeometricModel
        /// </summary>
        public override GeometricModel GeometricModel
        {
            get
            {
                return (GeometricModel)m_geometricModel.ObjectReference;              
            }
        }

        /// <summary>
        /// gets the GeometricSpaceType of PlanSpace
        /// </summary>
        public override GeometricSpaceType GeometricSpaceType
        {
            get { return GeometricSpaceType.PlanSpace; }
        }       
        #endregion

        #region AddEntity

        /// <summary>
        /// This method adds an entity to this geometric model.  This method sets the SpaceOwner of the 
        /// given element to this instance.
        /// </summary>
        /// <param name="name"> The entity's name </param>
        /// <param name="element"> The element to add</param> 
        /// <param name="featureFactory"> The <see cref="IFeatureFactory"/></param>
        private void AddEntity(string name, GeometricEntity element, IFeatureFactory featureFactory)
        {
            // Checked in this order: point, then linear, then surface. An element matching none is
            // still attached to the space, but without a name.
            PointFeaturizedEntity pointFeaturizedEntity = element as PointFeaturizedEntity;
            LinearEntity        linearFeaturizedEntity = element as LinearEntity;
            SurfaceEntity         surfaceEntity = element as SurfaceEntity;
            String prefix = "Plan-";
          

            if (pointFeaturizedEntity != null)
            {
                // For points, both null and empty names are replaced. Linear and surface names are
                // replaced only when null, so an empty string is passed through as given.
                if (String.IsNullOrEmpty(name))
                {
                    name = GeometricModel.PointEntityNameSet.GetNextAvailableName("1");
                }
                GeometricModel.PointEntityNameSet.Add(name, pointFeaturizedEntity, featureFactory);
            }
            else if (linearFeaturizedEntity != null)
            {
                if (name == null)
                    name = GeometricModel.LinearEntityNameSet.GetNextAvailableName(prefix);
                    
                GeometricModel.LinearEntityNameSet.Add(name, linearFeaturizedEntity, featureFactory);
            }
            else if (surfaceEntity != null)
            {
                if (name == null)
                    name = GeometricModel.SurfaceEntityNameSet.GetNextAvailableName(prefix);

                GeometricModel.SurfaceEntityNameSet.Add(name, surfaceEntity, featureFactory);
            }
            // The space back-reference is set after name registration.
            base.AddEntity(element);
        }
        #endregion

        #region Decorating existing entities with feature information

        /// <summary>
        /// Wraps existing entity with feature information. 
        /// </summary>
        /// <param name="name"></param>
        /// <param name="linearEntity2d"></param>
        /// <param name="factory"></param>
        /// <returns></returns>
       public LinearEntity2d CreateFeaturizedLinearEntity2dFromLinearEntity2d(string name,LinearEntity2d linearEntity2d, IFeatureFactory factory)
        {
            if (linearEntity2d == null)
                throw new ArgumentNullException("linearEntity2d");

            if (factory == null)
                throw new ArgumentNullException("factory");

            // Registers the given instance rather than a copy, and returns that same instance.
            AddEntity(name, linearEntity2d, factory);
            return linearEntity2d;
        }
       /// <summary>
       /// Wraps existing entity with feature information. 
       /// </summary>
       /// <param name="name"></param>
       /// <param name="pointEntity2d"></param>
       /// <param name="factory"></param>
       /// <returns></returns>
       public PointEntity2d CreateFeaturizedPointEntity2dFromPointEntity2d(string name, PointEntity2d pointEntity2d, IFeatureFactory factory)
       {
           if (pointEntity2d == null)
               throw new ArgumentNullException("linearEntity2d");

           if (factory == null)
               throw new ArgumentNullException("factory");

           AddEntity(name, pointEntity2d, factory);
           return pointEntity2d;
       }
       /// <summary>
       /// Wraps existing superelevation section with feature information.
       /// </summary>
       /// <param name="name">The name - maybe null</param>
       /// <param name="super">The superelevation section</param>
       /// <param name="factory">The feature factory</param>
       /// <returns>The superelevation section</returns>
       public SuperElevationSectionNamedEntity CreateFeaturizedSuperelevationSectionFromSuperelevationSection(string name, SuperElevationSectionNamedEntity super, IFeatureFactory factory)
       {
           if (super == null)
               throw new ArgumentNullException("linearEntity3d");

           if (factory == null)
               throw new ArgumentNullException("factory");

           String prefix = "Plan-";

           // Superelevation sections go to their own name set and are not attached to this space
           // through AddEntity.
           SuperElevationSectionNamedEntitySet superNameSet = this.GeometricModel.SuperElevationSectionNamedEntitySet;
           if (super != null)
           {
               // A null name gets the next free "Plan-" based name.
               if (name == null)
                   name = superNameSet.GetNextAvailableName(prefix);

               superNameSet.Add(name, super, factory);
           }
           
           return super;
       }
       #endregion

		#region FeaturizedPointEntity2d
		/// <summary>
		/// Defines a featurized point entity 2d factory
		/// </summary>
		private class FeaturizedPointEntity2dFactory: IPointEntity2dFactory, IPointOrderedListFactory
		{
			private PlanSpace m_planSpace;
			private IFeatureFactory m_featureFactory;
      private String m_name;

		  /// <summary>
		  /// The name and feature factory are fixed for the lifetime of this factory.
		  /// </summary>
		  public FeaturizedPointEntity2dFactory(PlanSpace planSpace, string name, IFeatureFactory featureFactory)
			{
				m_planSpace = planSpace;
				m_featureFactory = featureFactory;
        m_name = name;
			}

			/// <summary>
			/// Creates the point entity 2d featurized with given name.
			/// </summary>
			/// <param name="point">The point data</param>
			/// <returns>The point entity 2d</returns>
			public PointEntity2d CreatePointEntity2d(DPoint3d point)
			{
				return m_planSpace.CreateFeaturizedPointEntity2dInPlan(m_name, point, m_featureFactory);
			}

			public PointOrderedList CreatePointOrderedList(IEnumerable<DPoint3d> points)
			{
				return m_planSpace.CreateFeaturizedPointOrderedList(m_name, points, m_featureFactory);
			}
		}
		#endregion
		#region LinearEntity2d
		/// <summary>
		/// Defines a LinearEntity2dInPlan Factory
		/// </summary>
		private class LinearEntity2dInPlanFactory : ILinearEntity2dFactory
		{
			
			private PlanSpace m_planSpace;
            private bool m_assignChordDefinedFlag;

		   public LinearEntity2dInPlanFactory(PlanSpace planSpace, bool assignChordDefinedFlag )
			{
                m_planSpace = planSpace;
                m_assignChordDefinedFlag = assignChordDefinedFlag;

			}
			/// <summary>
			/// Defaults the chord-defined flag to true.
			/// </summary>
			public LinearEntity2dInPlanFactory(PlanSpace planSpace )
            : this(planSpace, true)
			{                
			}

            public LinearEntity2d CreateLinearEntity2d(LinearElement linearGeometry)
			{                
				return m_planSpace.CreateLinearEntity2dInPlan(linearGeometry, m_assignChordDefinedFlag);
			}

		}

		/// <summary>
		/// Defines a Featurized2dInPlanFactor
		/// </summary>
		private class FeaturizedLinearEntity2dInPlanFactory : ILinearEntity2dFactory
		{
			private PlanSpace m_planSpace;
			private IFeatureFactory m_featureFactory;
            private String m_name;
            private bool m_assignChordDefinedFlag;

			/// <summary>
			/// Defaults the chord-defined flag to true.
			/// </summary>
			public FeaturizedLinearEntity2dInPlanFactory(PlanSpace planSpace, string name, IFeatureFactory featureFactory)
                : this(planSpace, name, true, featureFactory)
			{
			}

            public FeaturizedLinearEntity2dInPlanFactory(PlanSpace planSpace, string name, bool assignChordDefinedFlag, IFeatureFactory featureFactory)
            {
                m_planSpace = planSpace;
                m_featureFactory = featureFactory;
                m_name = name;
                m_assignChordDefinedFlag = assignChordDefinedFlag;
            }

			/// <summary>
			/// Creates the LinearEntity2dinPlan featurized with given name.
			/// </summary>
			/// <param name="linearGeometry">The linear geometry</param>          
			/// <returns>The LinearEntity2dInPlan</returns>
			public LinearEntity2d CreateLinearEntity2d(LinearElement linearGeometry)
			{
				// Null geometry returns null, whereas the direct create method throws on null.
				if (linearGeometry != null)
					return m_planSpace.CreateFeaturizedLinearEntity2dInPlan(m_name, linearGeometry, m_assignChordDefinedFlag, m_featureFactory);
				else
					return null;
			}
		}
		#endregion
		#region PointEntity2d

		/// <summary>
		/// This class is used to create the PointEntity2d
		/// </summary>
		private class PointEntity2dFactory : IPointEntity2dFactory
		{
			private PlanSpace m_planSpace;

			internal PointEntity2dFactory(PlanSpace planSpace)
			{
				m_planSpace = planSpace;
			}

			public PointEntity2d CreatePointEntity2d(DPoint3d pointElement)
			{
				return m_planSpace.CreatePointEntity2d(pointElement);
			}
		}

		private class PointEntity2dInPlanFactory : IPointEntity2dFactory, IPointOrderedListFactory
		{
			private PlanSpace m_planSpace;

			internal PointEntity2dInPlanFactory(PlanSpace planSpace)
			{
				m_planSpace = planSpace;
			}

			public PointEntity2d CreatePointEntity2d(DPoint3d pointElement)
			{
				return m_planSpace.CreatePointEntity2dInPlan(pointElement);
			}

			public PointOrderedList CreatePointOrderedList(IEnumerable<DPoint3d> points)
			{
				return m_planSpace.CreatePointOrderedList(points);
			}
		}

		#endregion

		#region ConstrainedPointEntity2d
		/// <summary>
		/// This class is used to create ConstrainedPointEntity2d contained in this PlanSpace
		/// </summary>
		private class ConstrainedPointEntity2dFactory : IConstrainedPointEntity2dFactory
		{
			private PlanSpace m_planSpace;

			internal ConstrainedPointEntity2dFactory(PlanSpace planSpace)
			{
				m_planSpace = planSpace;
			}

			/// <summary>
			/// Creates a ConstrainedPointEntity2d
			/// </summary>
			/// <param name="tag"></param>
			/// <param name="owner"></param>
			/// <param name="baseElement"></param>
			/// <param name="pointElement"></param>
			/// <param name="useExtendedGeometry"></param>
			/// <returns></returns>
			public ConstrainedPointEntity2d CreateConstrainedPointEntity2d(int tag, BaseConstrainedPointOwnerRule owner,
																		   LinearEntity2d baseElement,
																		   DPoint3d pointElement, bool useExtendedGeometry)
			{
				return m_planSpace.CreateConstrainedPointEntity2d(tag, owner, baseElement, pointElement, useExtendedGeometry);
			}

			/// <summary>
			/// Creates a ConstrainedPointEntity2d
			/// </summary>
			/// <param name="tag"></param>
			/// <param name="owner"></param>
			/// <param name="baseElement"></param>
			/// <param name="pntOn"></param>
			/// <returns></returns>
			public ConstrainedPointEntity2d CreateConstrainedPointEntity2d(int tag, BaseConstrainedPointOwnerRule owner,
																		   LinearEntity2d baseElement, LinearPoint pntOn)
			{
				return m_planSpace.CreateConstrainedPointEntity2d(tag, owner, baseElement, pntOn);
			}
		}
		#endregion
		#endregion
	}
}
