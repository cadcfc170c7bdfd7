// Stand-in for the civil engine's vertex manipulator contract (declared by no part): a domain class's
// ManipulatorProvider hands one out for an object; the dispatcher keeps it only when it accepts the hit path.
using Bentley.RalmeNo.CadSystem;

namespace Bentley.RalmeNo.Objects.Presentation
{
    public interface IVertexManipulator
    {
        /// <summary>Prepares the manipulator for the vertex at path (inserting one when insert is set); false: it does not apply.</summary>
        bool OnInitialize(IObjectSpace objectSpace, bool insert, IHitPath path);
    }
}
