namespace Bentley.Cif.LinearGeometry
{
}
