// Stand-in for the host's COM model members GetNamedGroup and AddNewNamedGroup
// (Bentley.Interop.MicroStationDGN.ModelReference), for 194_ORDGeotechnicalTools: the model's named groups as the .NET
// NamedGroup keeps them in the design file.
using Bentley.DgnPlatformNET;
using Bentley.Host.Com;

namespace Bentley.Interop.MicroStationDGN
{
    internal static class ModelReferenceNamedGroups
    {
        /// <summary>The model's named group of this name, or null.</summary>
        internal static NamedGroupElement GetNamedGroup(this ModelReference modelReference, string Name)
        {
            DgnModel model = new DgnModel(modelReference.Data);
            NamedGroup group = new NamedGroupCollection(model).FindByName(Name);
            return group == null ? null : new NamedGroupElementObject(group, model);
        }

        /// <summary>Adds an empty named group of this name to the model.</summary>
        internal static NamedGroupElement AddNewNamedGroup(this ModelReference modelReference, string Name, string Description)
        {
            DgnModel model = new DgnModel(modelReference.Data);
            NamedGroup group = new NamedGroup(Name, Description, null, model);
            group.WriteToFile(true);
            return new NamedGroupElementObject(group, model);
        }
    }
}
