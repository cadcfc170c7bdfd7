// Stand-in for Autodesk.AutoCAD.GraphicsSystem.Device: a (here always off-screen) graphics device of a given size
// holding views.
using System;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.GraphicsSystem
{
    public class Device : IDisposable
    {
        internal Device(GraphicsKernel kernel) { Kernel = kernel; }

        internal GraphicsKernel Kernel { get; }
        internal System.Drawing.Size Size { get; private set; }
        internal List<View> Views { get; } = new List<View>();

        public RendererType DeviceRenderType { get; set; }

        public void OnSize(System.Drawing.Size size)
        {
            Size = size;
            foreach (var v in Views) v.Size = size;
        }

        public bool Add(View view)
        {
            Views.Add(view);
            view.Size = Size;
            return true;
        }

        /// <summary>
        /// Does nothing here, whereas AutoCAD's Device.Update redraws the device's views.
        /// </summary>
        public void Update() { }

        public void Dispose() => Views.Clear();
    }
}
