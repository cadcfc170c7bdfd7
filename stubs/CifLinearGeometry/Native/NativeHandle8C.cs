// Stand-in for the complex-constructions assembly's native 8-byte handle NativeHandle8C (global namespace): an opaque
// native record the managed constructor owns.
public struct NativeHandle8C
{
    private long storage;
}
