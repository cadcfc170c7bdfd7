// Stand-in for the civil engine's factory of presentation instances (declared by no part), offered by the handler
// provider: the concrete instance over instanceData for a presentation class. Compiled with this library because it names its
// PresentationLightweightClass.
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Objects.Presentation
{
    public interface IPresentationIECInstanceFactory
    {
        IECInstance CreatePresentationInstance(PresentationLightweightClass presentationClass, object instanceData);
    }
}
