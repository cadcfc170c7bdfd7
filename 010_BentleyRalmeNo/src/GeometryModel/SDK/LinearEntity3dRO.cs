/*
 * Subclasses LinearEntity3d with one constructor that receives a native LinearEntity3d pointer and
 * forwards it to the base constructor; nothing else is added or overridden.
 */
#pragma warning disable 1591, 1573, 0114

using System.Diagnostics.CodeAnalysis;

using Bentley.ECObjects.X3;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Schema.X1;
using Bentley.ECObjects.Schema.X3;
using Bentley.ECObjects.MixedMode;

//-----------------------------------------------------------------------------------------

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    internal class LinearEntity3dRO : LinearEntity3d
        {
        protected internal unsafe LinearEntity3dRO (Bentley.Cif.GeometryModel.SDK.LinearEntity3d* native) : base (native) { }
        }
}
