// Stand-in for the terrain engine's native DTMMeshEnumeratorImpl (global namespace in the mixed-mode assemblies): an opaque native object
// that the managed wrappers only point at.
internal struct DTMMeshEnumeratorImpl
{
}
