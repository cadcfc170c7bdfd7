// Stand-in for Autodesk.AutoCAD.GraphicsSystem.Model: the graphics cache a view draws its drawables into.
using System;

namespace Autodesk.AutoCAD.GraphicsSystem
{
    public class Model : IDisposable
    {
        internal Model(GraphicsKernel kernel) { Kernel = kernel; }

        internal GraphicsKernel Kernel { get; }

        public void Dispose() { }
    }
}
