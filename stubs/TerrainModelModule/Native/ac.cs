// Stand-in for the terrain assembly's native object the module class calls ac (global namespace, name as found): an
// opaque native object the module class only points at.
public struct ac
{
}
