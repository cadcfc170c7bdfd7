// Stand-in for the host's content view constants (Bentley.EC.Presentation.PresentationConstants): the accessor syntax of
// a column read through an expression (a property name, or "Relationship:index:Class.Property" through a relationship).
namespace Bentley.EC.Presentation
{
    public static class PresentationConstants
    {
        public const string ACCESSORSYNTAX_ECEXPRESSION = "ECExpression";
    }
}
