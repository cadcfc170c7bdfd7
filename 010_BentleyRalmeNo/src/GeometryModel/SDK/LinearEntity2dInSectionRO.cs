/*
 * Defines a subclass of LinearEntity2dInSection whose only member is a constructor that takes a
 * native LinearEntity2dInSection pointer and hands it unchanged to the base constructor, with no
 * added state.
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
    internal class LinearEntity2dInSectionRO : LinearEntity2dInSection
        {
        protected internal unsafe LinearEntity2dInSectionRO (Bentley.Cif.GeometryModel.SDK.LinearEntity2dInSection* native) : base (native) { }
        }
}
