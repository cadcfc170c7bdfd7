/*
 * Registers the CrossSectionDrawingSpace schema class with the EC lightweight model layer and
 * links its single-valued relationship ends to holder properties on the object. The Class getter
 * builds the class on its first read and derives it from the geometric space class. It passes
 * CrossSectionDrawingSpace.Create as the factory and installs the get and set holder delegates.
 * Both delegates switch on the relationship class name to choose between the linear-definition
 * holder and the geometric-model holder.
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
    /// Supplies EC binding and persistence for <see cref="CrossSectionDrawingSpace"/>.
    /// </summary>
    public class ECCrossSectionDrawingSpaceBinder
        {
        #region STATIC

        private const string CLASS_CrossSectionDrawingSpace = "CrossSectionDrawingSpace"; // EC Binding

        private static ModelLightweightClass m_class;

        /// <summary>
        /// Represents the schema class.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // The class is built and configured only on the first read and cached in m_class,
                // so every later read returns the same configured instance.
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create<CrossSectionDrawingSpace>(CLASS_CrossSectionDrawingSpace, ECGeometricSpaceBinder.Class, CrossSectionDrawingSpace.Create);

                    // Without these delegates, neither relationship below could reach the holder
                    // properties on a CrossSectionDrawingSpace.
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    }
                return m_class;
                }
            }

        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
            {
            // The name strings must match the schema's relationship class names exactly, because a
            // differently spelled name falls through the switch.
            switch (relation.RelationshipClass.Name)
                {
                case "CrossSectionDrawingSpace__LinearEntity2dInPlan":
                    return ((CrossSectionDrawingSpace)instance).LinearDefinitionHolder;

                case "CrossSectionDrawingSpace__GeoemtricModel":
                    return ((CrossSectionDrawingSpace)instance).GeometricModelHolder;
                }
            // Any relationship name not listed returns null.
            return null;
            }

        /// <summary>
        /// Uses the same two relationship names as GetObjectHolder to pick which holder property
        /// gets the supplied holder, and ignores any other name.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            switch (relation.RelationshipClass.Name)
                {
                case "CrossSectionDrawingSpace__LinearEntity2dInPlan":
                    ((CrossSectionDrawingSpace)instance).LinearDefinitionHolder = holder;
                    break;

                case "CrossSectionDrawingSpace__GeoemtricModel":
                    ((CrossSectionDrawingSpace)instance).GeometricModelHolder = holder;
                    break;
                }
            }
        #endregion
        }
    }
