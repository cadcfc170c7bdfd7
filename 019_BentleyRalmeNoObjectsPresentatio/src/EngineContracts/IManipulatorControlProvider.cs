// Stand-in for the civil engine's manipulator control provider contract (declared by no part): the controls a domain
// class offers for an object (and one of its EC instances, or null). Compiled with this library because it names its types.
using System.Collections.Generic;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Objects.Presentation
{
    public interface IManipulatorControlProvider
    {
        IEnumerable<ManipulatorControl> GetManipulatorControls(IObjectSpace objectSpace, ObjectReference objectRef, IECInstance instance);
    }
}
