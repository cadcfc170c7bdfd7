/*
 * Defines a TemplateDrop subclass consisting of one constructor that forwards a native
 * TemplateDrop pointer to the base constructor, with no added state or behaviour.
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
    internal class TemplateDropRO : TemplateDrop
        {
        protected internal unsafe TemplateDropRO (Bentley.Cif.GeometryModel.SDK.TemplateDrop* native) : base (native) { }
        }
}
