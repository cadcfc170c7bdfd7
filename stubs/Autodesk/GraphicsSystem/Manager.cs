// Stand-in for Autodesk.AutoCAD.GraphicsSystem.Manager: a document's graphics manager, which makes off-screen
// devices and models for a graphics kernel.
namespace Autodesk.AutoCAD.GraphicsSystem
{
    public class Manager
    {
        internal Manager() { }

        public static GraphicsKernel AcquireGraphicsKernel(KernelDescriptor descriptor) => new GraphicsKernel(descriptor);

        public Device CreateAutoCADOffScreenDevice(GraphicsKernel kernel) => new Device(kernel);

        public Model CreateAutoCADModel(GraphicsKernel kernel) => new Model(kernel);
    }
}
