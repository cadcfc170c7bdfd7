/*
 * Named set of annotation groups: Add builds a fresh AnnotationGroup and stores it under the given
 * name through the embedding base, and Get narrows the base lookup to AnnotationGroup.
 */
using Bentley.Geometry;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.AnnotationModel;

namespace Bentley.RalmeNo.ContentManagementModel
{
/// <summary>AnnotationGroupNameSet</summary>
public class AnnotationGroupNameSet : NamedEntitySetEmbedding
	{
   protected AnnotationGroupNameSet()
     {
     }
	 
   internal static AnnotationGroupNameSet Create ()
     {
     return new AnnotationGroupNameSet ();
     }
	 
  public AnnotationGroup Add (string name)
    {
    return Add(name, AnnotationGroup.Create()) as AnnotationGroup;
    }
    
  public new AnnotationGroup Get (string name)
    {
    // The as cast yields null when the stored entity is not an AnnotationGroup.
    return base.Get(name) as AnnotationGroup;
    }
	}
}
