// Stand-in for Autodesk.AutoCAD.GraphicsSystem.GraphicsKernel: the kernel devices and models are made for (the
// host's renderer is not rebuilt; the kernel keeps the descriptor it was acquired with).
namespace Autodesk.AutoCAD.GraphicsSystem
{
    public class GraphicsKernel
    {
        internal GraphicsKernel(KernelDescriptor descriptor) { Descriptor = descriptor; }

        internal KernelDescriptor Descriptor { get; }
    }
}
