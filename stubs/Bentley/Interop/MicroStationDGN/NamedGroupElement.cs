// Stand-in for the host's COM named group element (Bentley.Interop.MicroStationDGN.NamedGroupElement), for
// 194_ORDGeotechnicalTools; internal, and seen by the parts that use it (as the other element kinds). Implemented by
// Bentley.Host.Com.NamedGroupElementObject over the model's named group (the .NET NamedGroup's storage).
namespace Bentley.Interop.MicroStationDGN
{
    internal interface NamedGroupElement : Element
    {
        string Name { get; }
        /// <summary>Whether picking a member selects the member itself (kept on the group object).</summary>
        bool AllowSelectMembers { get; set; }
        void AddMember(Element Member);
    }
}
