using System;

using Bentley.RalmeNo;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.TerrainModel;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// A CrossSectionDrawingSpace 
    /// </summary>
    public class CrossSectionDrawingSpace : GeometricSpace
        {
        /// <summary>
        /// The holders are created at field initialisation so the properties never return a null
        /// holder, even on a transient instance.
        /// </summary>
        private IObjectHolder m_linearDefinitionHolder = new ObjectHolder ();
        private String m_modelName;
        private IObjectHolder m_geometricModelHolder = new ObjectHolder ();

        /// <summary>
        /// Called by GeometricModelAdminiistration.CreateGeometricSpaceFor 
        /// to persist a transient instance.
        /// </summary>
        protected CrossSectionDrawingSpace ()
            {
            }

        /// <summary>
        /// Conversion from static to dynamic method normalizes namespace and allows correct function of standard Officeobjects 
        /// create mechanism.
        /// </summary>
        /// <returns></returns>
        internal static CrossSectionDrawingSpace Create ()
            {
            return new CrossSectionDrawingSpace ();
            }

        /// <summary>
        /// Constructor which initializes the section space from an existing model (not stored as is the static template).
        /// </summary>
        /// <param name="linearDefinition"></param>
        /// <param name="modelName"></param>
        public CrossSectionDrawingSpace (LinearEntity2dInPlan linearDefinition, String modelName)
            {
            this.m_linearDefinitionHolder.ObjectReference = linearDefinition;
            // Starts at the model of the linear definition's space. A null linearDefinition throws
            // here.
            GeometricModel geometric = linearDefinition.GeometricSpace.GeometricModel;
            // Walks up to the first parent until an active civil model is reached. Only the first
            // parent of each model is followed. If a model has no parents, the walk ends on null.
            while (geometric != null && geometric.CivilModel.IsActive == false)
                {
                GeometricModel next = null;
                foreach (GeometricModel parent in geometric.ParentModels ())
                    {
                    next = parent;
                    break;
                    }
                geometric = next;
                }
            // If the walk ends on null, the geometric model holder keeps no reference and
            // GeometricModel returns null.
            if (geometric != null)
                this.GeometricModelHolder.ObjectReference = geometric;
            this.m_modelName = modelName;
            }

        /// <summary>
        /// GeometricSpaceType propety. Returns GeometricSpaceType.CrossSectionDrawingSpace.
        /// </summary>
        public override GeometricSpaceType GeometricSpaceType
            {
            get
                {
                return GeometricSpaceType.CrossSectionDrawingSpace;
                }
            }

        /// <summary>
        /// The GeometricModel defining the Geometry and ReferencedGeometry of the GeometricSpace.
        /// </summary>
        public override GeometricModel GeometricModel
            {
            get
                {
                // Returns null when the holder's object is missing or is not a GeometricModel.
                return m_geometricModelHolder.ObjectReference as GeometricModel;
                }
            }

        public LinearEntity2dInPlan LinearDefinition
            {
            get
                {
                return this.m_linearDefinitionHolder.ObjectReference as LinearEntity2dInPlan;
                }
            }

        internal IObjectHolder LinearDefinitionHolder
            {
            get
                {
                return this.m_linearDefinitionHolder;
                }
            set
                {
                this.m_linearDefinitionHolder = value;
                }
            }

        internal IObjectHolder GeometricModelHolder
            {
            get
                {
                return this.m_geometricModelHolder;
                }
            set
                {
                this.m_geometricModelHolder = value;
                }
            }

        /// <summary>
        /// The name can change after construction, since the constructor's modelName is only the
        /// starting value.
        /// </summary>
        public void SetModelName (String name)
            {
            this.m_modelName = name;
            }

        public String ModelName
            {
            get
                {
                return this.m_modelName;
                }
            }
        }
    }
