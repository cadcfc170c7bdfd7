// Stand-in for the host's contract of a pane descriptor that stands for one EC property
// (Bentley.ECObjects.UI.IECPropertyPropertyDescriptor): the property.
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.UI
{
    public interface IECPropertyPropertyDescriptor
    {
        IECProperty ECProperty { get; }
    }
}
