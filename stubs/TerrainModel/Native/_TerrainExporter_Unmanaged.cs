// Stand-in for the terrain formats engine's native _TerrainExporter_Unmanaged (global namespace in the mixed-mode assemblies): the native
// block a managed importer, exporter or converter owns; opaque.
internal struct _TerrainExporter_Unmanaged
{
}
