// Stand-in for the host's COM view object: a view window of the active design file by its number (the stand-in has
// no windows; view 1 is the last one used), looking at the area its ViewState keeps (master units).
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed partial class ViewObject : View, global::MicroStationDGN.View
    {
        private readonly DesignData design;

        internal ViewObject(int index, DesignData design = null)
        {
            Index = index;
            this.design = design ?? HostRuntime.ActiveDesign;
        }

        public int Index { get; }

        private ViewState State
        {
            get { return ViewState.Of(design, Index); }
        }

        /// <summary>The lower left corner of the area the view shows.</summary>
        public Point3d Origin
        {
            get { return new Point3d { X = State.Origin.X, Y = State.Origin.Y, Z = State.Origin.Z }; }
            set { State.Origin = new Bentley.GeometryNET.DPoint3d(value.X, value.Y, value.Z); }
        }

        /// <summary>The width and height of the area the view shows.</summary>
        public Point3d Extents
        {
            get { return new Point3d { X = State.Extents.X, Y = State.Extents.Y, Z = State.Extents.Z }; }
            set { State.Extents = new Bentley.GeometryNET.DPoint3d(value.X, value.Y, value.Z); }
        }

        /// <summary>The view's rotation (the stand-in's views all look at the plan: none).</summary>
        public Matrix3d Rotation
        {
            get { return new Matrix3d { RowX = new Point3d { X = 1 }, RowY = new Point3d { Y = 1 }, RowZ = new Point3d { Z = 1 } }; }
        }

        public bool IsOpen
        {
            get { return State.On; }
            set { State.On = value; }
        }

        /// <summary>The stand-in draws nothing; the view shows its area as it is.</summary>
        public void Redraw()
        {
        }
    }
}
