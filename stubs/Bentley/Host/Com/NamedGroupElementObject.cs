// Stand-in for the host's COM named group element object, for 194_ORDGeotechnicalTools: a view of a model's named group
// as the .NET NamedGroup keeps it in the design file (name, description, member ids). A member added is written to
// the file at once.
using Bentley.DgnPlatformNET;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class NamedGroupElementObject : ElementObject, NamedGroupElement
    {
        private readonly NamedGroup group;
        private readonly DgnModel model;

        internal NamedGroupElementObject(NamedGroup group, DgnModel model) : base(new ElementData { Type = "NamedGroup" })
        {
            this.group = group;
            this.model = model;
        }

        public string Name
        {
            get { return group.Name; }
        }

        public bool AllowSelectMembers { get; set; }

        public void AddMember(Element Member)
        {
            group.AddMember(Member.ID, model, null);
            group.WriteToFile(true);
        }
    }
}
