// Stand-in host key-in "model type <Normal|Sheet|Drawing>": sets the active model's type.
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
    }
}
