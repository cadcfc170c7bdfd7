// Stand-in for the civil engine's native best-fit algorithm (Bentley.Cif.LinearGeometry.Regression.Algorithm): an
// opaque native object the managed regression wrapper points at (its first int is the Jacobian row count).
namespace Bentley.Cif.LinearGeometry.Regression
{
    public struct Algorithm
    {
        private int numberJacobianRows;
    }
}
