// Stand-in for the CAD layer's answer before a host command acts on a civil element
// (Bentley.RalmeNo.CadSystem.PreActionStatus; declared by no part): go on, block, drop to the host's plain command,
// or the normal drop.
namespace Bentley.RalmeNo.CadSystem
{
    public enum PreActionStatus
    {
        OK = 0,
        Block = 1,
        DropToPlainMS = 2,
        NormalDrop = 3,
    }
}
