/*
 * Callback signatures shared by the tool, locate and agenda interfaces. Locate filters judge a hit
 * path, button handlers return a bool, and object-hit callbacks return an ObjectAgendaAction for
 * each object key they get.
 */
using System.Windows.Forms;

using Bentley.RalmeNo.Graphics;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.CadSystem
{
    /// <summary>
    /// The point is nullable, so a filter has to cope with a locate that carries no point.
    /// </summary>
    public delegate ILocateFilterResponse LocateDelegate(IHitPath hitPath, DPoint3d? point, IViewport viewort);

    public delegate void ModelChangeEventHandler(object sender, ModelChangedEventArg args);

    public delegate bool ModifierKeyTransitionEventHandler(bool wentDown, Keys key);

    public delegate void ObjectSpaceChangeEventHandler(object sender, ObjectSpaceChangeEventsArgs e);

    /// <summary>
    /// IObjectAgenda's AddFromPolygon and AddFromSelection take this delegate together with a
    /// userArgs object of the same type.
    /// </summary>
    public delegate ObjectAgendaAction OnObjectHitDelegate(ObjectKey objectKey, object userArgs);

    public delegate bool ToolButtonEventHandler(IButtonEvent buttonEvent);

    public delegate void ToolComplexDynamicsHandler(IButtonEvent buttonEvent);

    public delegate void ToolEventHandler();
}
