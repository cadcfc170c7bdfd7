/*
 * Registers SolidGeometryAspect as a lightweight EC class that derives from the geometric geometry
 * aspect class, and provides only object holder delegates. Six relationships, named by string
 * literals, map to six holder members: top, bottom and four sides. Each relationship name ends
 * with the name of the member it uses. Holders are read or written only when the relationship is
 * traversed in the forward direction. Every other name or direction returns null on read and
 * changes nothing on write.
 */
using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Utilities;
using Bentley.RalmeNo.Common;
using Bentley.RalmeNo.Common.Binders;
using Bentley.RalmeNo.Common.Utilities;
using Bentley.RalmeNo.ContentManagementModel.ECProxy;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.ContentManagementModel.EC;
using Bentley.RalmeNo.ECPlatform.Geometry;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
    {
    /// <summary>
    /// Only the cached Class getter and the holder delegates it registers are defined here.
    /// </summary>
    public class ECSolidGeometryAspectBinder
        {
        /// <summary>
        /// Cached class definition; it is null until Class is first read.
        /// </summary>
        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;

        /// <summary>
        /// EC class name passed to ModelLightweightClass.Create.
        /// </summary>
        private const string CLASS_SolidGeometryAspect = "SolidGeometryAspect";

        /// <summary>
        ///     <para>
        ///         Contains the static class binder for <see cref="SolidGeometryAspect" />.
        ///     </para>
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // The first access builds and caches the class; later accesses return the cached
                // one.
                if (null == m_class)
                    {
                    // The parent class binder supplies the inherited definition;
                    // SolidGeometryAspect.Create is the factory passed for new instances.
                    m_class = ModelLightweightClass.Create<SolidGeometryAspect>(CLASS_SolidGeometryAspect, ECClassBinder<ECGeometricGeometryAspectBinder>.Class, SolidGeometryAspect.Create);
                    // Registers the delegates that connect the six template relationships to the
                    // aspect's holder members.
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    }

                return m_class;
                }
            }
        #region Object Holder Delegates
        /// <summary>
        /// Finds the holder by exact name comparison. For example,
        /// "SolidGeometryAspect__SideElementTemplateHolder3" in the forward direction returns
        /// SideElementTemplateHolder3.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
            {
            IObjectHolder holder = null;

            string relationshipName = relation.RelationshipClass.Name;

            // These literals must match the schema's relationship class names character for
            // character, because == is an ordinal, case-sensitive comparison.
            if (relationshipName == "SolidGeometryAspect__TopElementTemplateHolder")
                {
                // A backward traversal of the same relationship falls through and returns null.
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    holder = ((SolidGeometryAspect)instance).TopElementTemplateHolder;
                    }
                }
            else if (relationshipName == "SolidGeometryAspect__BottomElementTemplateHolder")
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    holder = ((SolidGeometryAspect)instance).BottomElementTemplateHolder;
                    }
                }
            else if (relationshipName == "SolidGeometryAspect__SideElementTemplateHolder1")
                {
                // The four side templates are separate relationships and separate members,
                // numbered 1 to 4.
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    holder = ((SolidGeometryAspect)instance).SideElementTemplateHolder1;
                    }
                }
            else if (relationshipName == "SolidGeometryAspect__SideElementTemplateHolder2")
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    holder = ((SolidGeometryAspect)instance).SideElementTemplateHolder2;
                    }
                }
            else if (relationshipName == "SolidGeometryAspect__SideElementTemplateHolder3")
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    holder = ((SolidGeometryAspect)instance).SideElementTemplateHolder3;
                    }
                }
            else if (relationshipName == "SolidGeometryAspect__SideElementTemplateHolder4")
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    holder = ((SolidGeometryAspect)instance).SideElementTemplateHolder4;
                    }
				}
			 // Null when no name matched or the direction was not Forward.
			 return holder;
			}

		/// <summary>
		/// Stores the holder in the member that GetObjectHolder reads for the same name. If a name
		/// is renamed or added, both methods must change together, or a stored holder can no longer
		/// be found.
		/// </summary>
		private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
			{
			string relationshipName = relation.RelationshipClass.Name;

			// Uses the same literal as the matching branch in GetObjectHolder.
			if (relationshipName == "SolidGeometryAspect__TopElementTemplateHolder")
				{
				if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
					{
					((SolidGeometryAspect)instance).TopElementTemplateHolder = holder;
					}
				}
			else if (relationshipName == "SolidGeometryAspect__BottomElementTemplateHolder")
				{
				if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
					{
					((SolidGeometryAspect)instance).BottomElementTemplateHolder = holder;
					}
				}
			else if (relationshipName == "SolidGeometryAspect__SideElementTemplateHolder1")
				{
				if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
					{
					((SolidGeometryAspect)instance).SideElementTemplateHolder1 = holder;
					}
				}
			else if (relationshipName == "SolidGeometryAspect__SideElementTemplateHolder2")
				{
				if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
					{
					((SolidGeometryAspect)instance).SideElementTemplateHolder2 = holder;
					}
				}
			else if (relationshipName == "SolidGeometryAspect__SideElementTemplateHolder3")
				{
				if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
					{
					((SolidGeometryAspect)instance).SideElementTemplateHolder3 = holder;
					}
				}
			else if (relationshipName == "SolidGeometryAspect__SideElementTemplateHolder4")
				{
				// The last branch. A name that matches nothing is ignored without any error.
				if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
					{
					((SolidGeometryAspect)instance).SideElementTemplateHolder4 = holder;
					}
				}
			}
		}
		#endregion // Object Holder Delegates
	}
