// Stand-in for the civil engine's EC property manipulator contract (declared by no part): a manipulator control that
// edits one EC property value; ECPropertyControl implements it.
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Objects.Presentation
{
    public interface IECPropertyManipulator
    {
        IECPropertyValue PropertyValue { get; }
    }
}
