// The native function groups of this mixed-mode assembly that its managed code calls by class name besides Module1
// (NativeMethods, CifGeometryModel, NativeCppSDK4BehaviorsExportCAPI): their functions are native and declared without
// bodies in NativeClasses.Generated.cs (the civil engine is not in the tree). The names are kept as the code calls them.
internal static partial class NativeMethods
{
}

internal static partial class CifGeometryModel
{
}

internal static partial class NativeCppSDK4BehaviorsExportCAPI
{
}
