using System;
using System.Runtime.InteropServices;
using Bentley.GeometryNET;
using System.Windows;
using System.Runtime.InteropServices.ComTypes;
using System.Dynamic;
using ECObj = Bentley.ECObjects;
using Bentley.RalmeNo.Common;

namespace Bentley.RalmeNo.LinearGeometry
{
    // Delegate for stroking by specific element.
    public delegate StrokingByComponentParameter GetStrokeByComponentParameter(LinearElement element,
                                                                               LinearElement component,
                                                                               int componentIndex,
                                                                               [MarshalAs(UnmanagedType.U1)] bool complexComponent);
}
