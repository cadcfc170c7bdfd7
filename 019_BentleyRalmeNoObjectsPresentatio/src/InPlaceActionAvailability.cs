using System;

namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// Where an in-place action is offered: the view's context menu, the other context menus, the quick tool box. An
    /// action is offered in a place when its availability holds that place's flag.
    /// </summary>
    [Flags]
    public enum InPlaceActionAvailability
    {
        NoWhere = 0,
        ViewRMBMenu = 1,
        QuickToolBox = 2,
        AllRMBMenus = ViewRMBMenu | 4,
        Everywhere = AllRMBMenus | QuickToolBox,
    }
}
