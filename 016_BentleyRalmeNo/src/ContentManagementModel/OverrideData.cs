using System.Collections.Generic;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>The roles (by name) an annotation definition (by name) is to play where an annotation group is added to a host.</summary>
    public class OverrideData
    {
        public OverrideData(string annotationDefinitionName, IEnumerable<string> roleNames)
        {
            AnnotationDefinitionName = annotationDefinitionName;
            RoleNames = new List<string>(roleNames ?? new string[0]);
        }

        public string AnnotationDefinitionName { get; private set; }

        public IList<string> RoleNames { get; private set; }
    }
}
