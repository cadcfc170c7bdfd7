// Stand-in host key-ins for deleting a model and undoing that: "model delete <name>" removes a model of the active
// file (not the active one); "undo" restores the model deleted last. Both tell the add-ins' model changed handlers.
using System.Collections.Generic;
using Bentley.MstnPlatformNET;

namespace Bentley.Host.Keyins
{
    internal static class ModelDeleteKeyins
    {
        private static readonly Stack<ModelData> deleted = new Stack<ModelData>();

        [HostKeyin("model delete")]
        private static void DeleteModel(string unparsed)
        {
            ModelData model = HostRuntime.ActiveDesign?.FindModel(FileKeyins.Unquote(unparsed));
            if (model == null) { HostRuntime.Print("Model not found: " + unparsed); return; }
            if (model == HostRuntime.ActiveModel) { HostRuntime.Print("The active model cannot be deleted"); return; }
            model.Design.Models.Remove(model);
            deleted.Push(model);
            HostRuntime.Print("Model deleted: " + model.Name);
            AddIn.RaiseModelChanged(model, AddIn.ModelChangedEventArgs.ChangeType.Delete);
        }

        [HostKeyin("undo")]
        private static void Undo(string unparsed)
        {
            if (deleted.Count == 0) { HostRuntime.Print("Nothing to undo"); return; }
            ModelData model = deleted.Pop();
            model.Design.Models.Add(model);
            HostRuntime.Print("Model restored: " + model.Name);
            AddIn.RaiseModelChanged(model, AddIn.ModelChangedEventArgs.ChangeType.UnDelete);
        }
    }
}
