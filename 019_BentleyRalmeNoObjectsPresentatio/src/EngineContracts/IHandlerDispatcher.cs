// Stand-in for the civil engine's handler dispatcher contract (declared by no part): what the CAD layer asks of the
// presentation library for an object key. Compiled with this library because it names its own types; ObjectHandlerManager
// implements it.
using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.Objects.Presentation
{
    public interface IHandlerDispatcher
    {
        void Draw(ObjectKey key, Bentley.RalmeNo.Graphics.IViewContext viewContext);
        bool DrawCut(ObjectKey key, Bentley.RalmeNo.Graphics.ICutPlane cutPlane, Bentley.RalmeNo.Graphics.IViewContext viewContext);
        MSCommands.CommandHandler GetCommandHandler(Type handlerType, ObjectKey key);
        string GetDescription(ObjectKey key, int desiredLength);
        string GetPathDescription(ObjectKey key, Bentley.RalmeNo.CadSystem.IDisplayPath path);
        ECInstanceList GetPropertiesForPropertyPane(ObjectKey ecKey, bool includeMSPropertes);
        ECInstanceList GetPublishedPresentationProperties(ObjectKey ecKey);
        bool IncludeInIModel(ObjectKey ecKey);
        PresentationFilterReturnValue FilterProperty(ObjectKey ecKey, string requestor, string controlType, string propertyEnabler, string category, string stateFileName, IECPropertyValue propertyValue, ECInstanceListSet instanceListSet);
        IObjectManipulator GetObjectManipulator(ObjectKey ecKey);
        ITransformManipulator GetTransformManipulator(ObjectKey ecKey, AgendaOperation opType, AgendaModify modify);
        IVertexManipulator GetVertexManipulator(ObjectKey ecKey, bool insert, Bentley.RalmeNo.CadSystem.IHitPath path);
        ObjectKey GetParentForSelectionExpand(ObjectKey ecKey);
        IDrawHandler GetDrawHandler(ObjectKey key);
        void CallDrawHandler(ObjectKey key, IDrawHandler handler, Bentley.RalmeNo.Graphics.IViewContext viewContext);
    }
}
