// Stand-in for Autodesk.AutoCAD.EditorInput.Jig: an interactive drag; Editor.Drag runs it.
namespace Autodesk.AutoCAD.EditorInput
{
    public abstract class Jig
    {
        protected internal abstract SamplerStatus Sampler(JigPrompts prompts);
        protected internal abstract bool UpdateJig();
    }
}
