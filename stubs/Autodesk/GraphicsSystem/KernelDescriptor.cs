// Stand-in for Autodesk.AutoCAD.GraphicsSystem.KernelDescriptor: the requirements a graphics kernel is acquired by.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.GraphicsSystem
{
    public class KernelDescriptor
    {
        internal List<UniqueString> Requirements { get; } = new List<UniqueString>();

        public void addRequirement(UniqueString requirement) => Requirements.Add(requirement);
    }
}
