// Stand-in for Autodesk.AutoCAD.EditorInput.SamplerStatus: what a jig's sampler found.
namespace Autodesk.AutoCAD.EditorInput
{
    public enum SamplerStatus
    {
        OK = 0,
        NoChange = 1,
        Cancel = 2,
    }
}
