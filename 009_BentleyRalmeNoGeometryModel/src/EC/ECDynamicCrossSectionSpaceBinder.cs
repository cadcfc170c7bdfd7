/*
 * Registers the DynamicCrossSectionSpace schema class as a child of the geometric space class and
 * connects its geometric-model relationship to a holder property. The Class getter creates the
 * class on its first read with DynamicCrossSectionSpace.Create as the factory, then installs the
 * get and set holder delegates. Both delegates react only to
 * GeometricModel__DynamicCrossSectionSpace.
 */
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Metadata;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.LinearGeometry.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// Supplies EC binding and persistence for <see cref="DynamicCrossSectionSpace"/>.
    /// </summary>
    public class ECDynamicCrossSectionSpaceBinder
        {
        #region STATIC

        private const string CLASS_DynamicCrossSectionSpace = "DynamicCrossSectionSpace"; // EC Binding

        private static ModelLightweightClass m_class;

        /// <summary>
        /// Represents the schema class.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // The class is built and configured only on the first read, and the same cached
                // instance is returned afterwards.
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create<DynamicCrossSectionSpace>(CLASS_DynamicCrossSectionSpace, ECGeometricSpaceBinder.Class, DynamicCrossSectionSpace.Create);

                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    }
                return m_class;
                }
            }

        /// <summary>
        /// Returns GeometricModelHolder for the one recognised relationship name, whichever
        /// direction is given, and null for any other name.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
            {
            if (relation.RelationshipClass.Name == "GeometricModel__DynamicCrossSectionSpace")
                {
                return ((DynamicCrossSectionSpace)instance).GeometricModelHolder;                
                }
            return null;
            }

        /// <summary>
        /// Stores the holder only for GeometricModel__DynamicCrossSectionSpace; any other
        /// relationship leaves the object unchanged.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            if (relation.RelationshipClass.Name == "GeometricModel__DynamicCrossSectionSpace")
                {
                ((DynamicCrossSectionSpace)instance).GeometricModelHolder = holder;
                }
            }
        #endregion
        }
    }
