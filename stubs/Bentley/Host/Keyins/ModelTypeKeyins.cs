// Stand-in host key-ins "model type <Normal|Sheet|Drawing>" (sets the active model's type) and "model 3d" (makes the
// active model a 3D one; models are 2D until then).
namespace Bentley.Host.Keyins
{
    internal static class ModelTypeKeyins
    {
        [HostKeyin("model type")]
        private static void ModelType(string unparsed)
        {
            if (HostRuntime.ActiveModel == null) { HostRuntime.Print("No design file open"); return; }
            HostRuntime.ActiveModel.Type = FileKeyins.Unquote(unparsed);
            HostRuntime.Print("Model " + HostRuntime.ActiveModel.Name + " type: " + HostRuntime.ActiveModel.Type);
        }

        [HostKeyin("model 3d")]
        private static void Model3D(string unparsed)
        {
            if (HostRuntime.ActiveModel == null) { HostRuntime.Print("No design file open"); return; }
            HostRuntime.ActiveModel.Is3D = true;
            HostRuntime.Print("Model " + HostRuntime.ActiveModel.Name + " is 3D");
        }
    }
}
