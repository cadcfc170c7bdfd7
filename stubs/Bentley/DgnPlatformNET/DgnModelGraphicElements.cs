// Stand-in for the host's graphic element list of a model (Bentley.DgnPlatformNET.DgnModel.GetGraphicElements), as an
// extension so the shared model file stays as it is: the stand-in's models hold graphic elements only.
namespace Bentley.DgnPlatformNET
{
    public static class DgnModelGraphicElements
    {
        public static ModelElementsCollection GetGraphicElements(this DgnModel model)
        {
            return model.GetElements();
        }
    }
}
