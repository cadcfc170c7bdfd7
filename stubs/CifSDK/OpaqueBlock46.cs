// Stand-in for an opaque native block (global OpaqueBlock46) of the civil SDK's mixed-mode assembly: the native
// stationing formatter as its destructor sees it.
public struct OpaqueBlock46
{
}
