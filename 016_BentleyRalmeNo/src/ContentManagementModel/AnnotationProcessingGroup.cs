/*
 * Holds, for one model tag, an annotation group and the featurized entities, roles and annotations
 * tied to it. The group sits in an object holder and the three collections in untyped lists, which
 * ECAnnotationProcessingGroupBinder swaps through the internal properties. The typed views read
 * whichever list is current.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>
    /// The annotations an annotation group made for featurized entities in one scan-model (ModelTag): the group, the
    /// roles drawn, the entities and the annotations (AnnotationProcessingGroup__* relationships).
    /// </summary>
    public class AnnotationProcessingGroup : Entity
    {
        private IObjectHolder m_annotationGroupHolder = new ObjectHolder();
        /// <summary>
        /// Untyped so a binder can supply its own lists; the typed views cast each element, so a
        /// wrong type throws on enumeration and nulls are skipped.
        /// </summary>
        private IList m_featurizedEntities = new ArrayList();
        private IList m_roles = new ArrayList();
        private IList m_annotations = new ArrayList();

        protected AnnotationProcessingGroup()
        {
        }

        internal static AnnotationProcessingGroup Create()
        {
            return new AnnotationProcessingGroup();
        }

        /// <summary>
        /// The lists start empty; only the group and the model tag are set.
        /// </summary>
        public AnnotationProcessingGroup(AnnotationGroup annotationGroup, uint modelTag)
        {
            m_annotationGroupHolder.ObjectReference = annotationGroup;
            ModelTag = modelTag;
        }

        /// <summary>The scan-model the annotations are for.</summary>
        public uint ModelTag { get; set; }

        internal IObjectHolder AnnotationGroupHolder { get { return m_annotationGroupHolder; } set { m_annotationGroupHolder = value; } }

        public AnnotationGroup AnnotationGroup { get { return m_annotationGroupHolder.ObjectReference as AnnotationGroup; } }

        internal IList FeaturizedEntitiesList { get { return m_featurizedEntities; } set { m_featurizedEntities = value; } }

        internal IList RolesList { get { return m_roles; } set { m_roles = value; } }

        internal IList AnnotationsList { get { return m_annotations; } set { m_annotations = value; } }

        public IEnumerable<FeaturizedEntity> FeaturizedEntities { get { return m_featurizedEntities.Cast<FeaturizedEntity>().Where(e => e != null); } }

        public IEnumerable<Role> Roles { get { return m_roles.Cast<Role>().Where(r => r != null); } }

        public IEnumerable<Annotation> Annotations { get { return m_annotations.Cast<Annotation>().Where(a => a != null); } }

        /// <summary>
        /// Null annotations are ignored, so this method never adds a null to the list.
        /// </summary>
        public void AddAnnotation(Annotation annotation)
        {
            if (annotation != null)
                m_annotations.Add(annotation);
        }
    }
}
