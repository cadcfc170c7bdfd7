// Stand-in for Autodesk.Civil.DatabaseServices.SubassemblyGenerator: what draws a subassembly, the assembly (DLL
// path) and the class in it.
namespace Autodesk.Civil.DatabaseServices
{
    public class SubassemblyGenerator
    {
        internal SubassemblyGenerator(string projectOrAssemblyName, string macroOrClassName)
        {
            ProjectOrAssemblyName = projectOrAssemblyName;
            MacroOrClassName = macroOrClassName;
        }

        public string ProjectOrAssemblyName { get; }
        public string MacroOrClassName { get; }
    }
}
