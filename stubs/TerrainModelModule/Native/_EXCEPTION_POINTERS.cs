// Stand-in for the C runtime's _EXCEPTION_POINTERS (global namespace): an opaque native record the module class's
// frame-unwind filter points at.
public struct _EXCEPTION_POINTERS
{
}
