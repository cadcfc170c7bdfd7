// The object handlers' display, draw and action contracts, declared by no file of the part: written here from their
// callers (ObjectHandler, DefaultHandler, SlaveRepresentationHandler, ObjectHandlerManager, Action, ActionSeparator).
using System.Collections.Generic;
using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo.Graphics;

namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// Texts shown for an object: its name, whether it is named, its description and its description along a path.
    /// </summary>
    public interface IDisplayHandler
    {
        string GetPathDescription(object obj, IDisplayPath path);
        string GetDescription(object obj, int desiredLength);
        string GetDisplayName(object obj);
        bool IsNamed(object obj);
    }

    /// <summary>
    /// Draws an object and gives its display information.
    /// </summary>
    public interface IDrawHandler
    {
        void Draw(object obj, IViewContext viewContext);
        bool GetDisplayInfo(object obj, IDisplayInfo displayInfo);
    }

    /// <summary>
    /// Draws the cut of an object by a plane; false when nothing was drawn.
    /// </summary>
    public interface IDrawCutHandler
    {
        bool DrawCut(object obj, ICutPlane cutPlane, IViewContext viewContext);
    }

    /// <summary>
    /// Gives the actions offered on one navigator node, or on several nodes chosen together; the result is a status.
    /// </summary>
    public interface IActionGenerator
    {
        int GetActionList(object nodeIn, IList<Action> actionArrayOut);
        int GetMultiActionList(IList<NavObject> nodesIn, IList<Action> actionArrayOut);
    }
}
