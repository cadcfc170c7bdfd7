// Stand-in for the host's ECRelationshipClass.IsExplicit (Bentley.ECObjects.Schema), for 019's presentation
// relationship (which overrides it with its ends): a relationship is explicit when neither end names a class.
namespace Bentley.ECObjects.Schema
{
    public partial class ECRelationshipClass
    {
        public virtual bool IsExplicit
        {
            get { return Source.GetClasses().Length == 0 && Target.GetClasses().Length == 0; }
        }
    }
}
