// Stand-in for Autodesk.Civil.DatabaseServices.Subassembly: a corridor subassembly placed in the drawing, with its
// help file and the generator that draws it (GeometryGenerator: the assembly and class of the generator). Stand-in
// only: GeneratorAssemblyName and GeneratorClassName keep the generator with the drawing.
namespace Autodesk.Civil.DatabaseServices
{
    public class Subassembly : Entity
    {
        private string name = "", helpFile = "", generatorAssemblyName = "", generatorClassName = "";

        public string Name { get => name; set { RecordChange(); name = value ?? ""; } }
        public string HelpFile { get => helpFile; set { RecordChange(); helpFile = value ?? ""; } }
        public string GeneratorAssemblyName { get => generatorAssemblyName; set { RecordChange(); generatorAssemblyName = value ?? ""; } }
        public string GeneratorClassName { get => generatorClassName; set { RecordChange(); generatorClassName = value ?? ""; } }

        [AutodeskHost.HostTransient] public SubassemblyGenerator GeometryGenerator => new SubassemblyGenerator(generatorAssemblyName, generatorClassName);
    }
}
