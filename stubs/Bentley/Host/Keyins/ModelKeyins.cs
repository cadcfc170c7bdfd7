// Stand-in host key-ins for models and levels: "model create <name>", "model active <name>", "level create <name>",
// "active level <name>". Making a model active tells the model-activate handlers before and after.
namespace Bentley.Host.Keyins
{
    internal static class ModelKeyins
    {
        [HostKeyin("model create")]
        private static void CreateModel(string unparsed)
        {
            if (HostRuntime.ActiveDesign == null) { HostRuntime.Print("No design file open"); return; }
            HostRuntime.ActiveModel = HostRuntime.ActiveDesign.AddModel(FileKeyins.Unquote(unparsed));
            HostRuntime.Print("Model created: " + HostRuntime.ActiveModel.Name);
        }

        [HostKeyin("model active")]
        private static void ActivateModel(string unparsed)
        {
            ModelData model = HostRuntime.ActiveDesign?.FindModel(FileKeyins.Unquote(unparsed));
            if (model == null) { HostRuntime.Print("Model not found: " + unparsed); return; }
            ModelActivation.Before(model);
            HostRuntime.ActiveModel = model;
            HostRuntime.Print("Active model: " + model.Name);
            ModelActivation.After(model);
            Bentley.MstnPlatformNET.AddIn.RaiseModelChanged(model, Bentley.MstnPlatformNET.AddIn.ModelChangedEventArgs.ChangeType.Active);
        }

        [HostKeyin("level create")]
        private static void CreateLevel(string unparsed)
        {
            if (HostRuntime.ActiveDesign == null) { HostRuntime.Print("No design file open"); return; }
            LevelData level = HostRuntime.ActiveDesign.AddLevel(FileKeyins.Unquote(unparsed));
            HostRuntime.Print("Level created: " + level.Name);
        }

        [HostKeyin("active level")]
        private static void ActiveLevel(string unparsed)
        {
            LevelData level = HostRuntime.ActiveDesign?.FindLevel(FileKeyins.Unquote(unparsed));
            if (level == null) { HostRuntime.Print("Level not found: " + unparsed); return; }
            HostRuntime.ActiveLevel = level.Name;
            HostRuntime.Print("Active level: " + level.Name);
        }
    }
}
