// Stand-in for the civil engine's native BCLINEARELCOLLECTION (global namespace): an opaque native collection of
// linear elements that the managed wrappers only point at.
public struct BCLINEARELCOLLECTION
{
}
