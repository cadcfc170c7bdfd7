// Stand-in for the civil engine's self-locating manipulator control (Bentley.RalmeNo.Objects.ILocateControl; declared
// by no part): a control that decides itself whether a button event hits it.
using Bentley.RalmeNo.Graphics;

namespace Bentley.RalmeNo.Objects
{
    public interface ILocateControl
    {
        bool Locate(IButtonEvent ev);
    }
}
