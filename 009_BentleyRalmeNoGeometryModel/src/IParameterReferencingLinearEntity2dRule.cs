/*
 * Exposes a reference element and replaces it, optionally reversed.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public interface IParameterReferencingLinearEntity2dRule
    {
        LinearEntity2d ReferenceElement { get; }

        void ReplaceReferenceElement(LinearEntity2d newReference, bool reverse);
    }
}
