/*
 * Callback type that receives a pavement marking and a 3D point.
 */
using System.Windows;
using Common;

namespace PavementMarkingTool
{
    public delegate void StripeSelected( PavementMarking x, Bentley.GeometryNET.DPoint3d point);
}
