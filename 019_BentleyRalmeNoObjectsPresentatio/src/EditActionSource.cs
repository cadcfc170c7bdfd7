/*
 * Turns the actions that ObjectHandlerManager reports for a hit path into entries of the view's
 * right-click menu. TestPath adds nothing for a null path or an empty action list. Otherwise
 * addActionsToArray walks the action tree recursively, making submenus from actions with children
 * and plain entries from the rest. The constructor builds a 16 by 16 icon and a sprite from it
 * through the view manager.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;

using Bentley.GeometryNET;

using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo.Graphics;

namespace Bentley.RalmeNo.Objects.Presentation
  {
  class EditActionSource : IEditActionSource
    {
    readonly ISprite m_sprite;
    readonly Icon m_icon;
    public EditActionSource (IViewManager viewManager)
      {
      m_icon = new System.Drawing.Icon(Resources.CivilElementMenu, new Size(16,16));
      m_sprite = viewManager.CreateSpriteFromIcon(m_icon);
      }

    void addActionsToArray (IList<InPlaceAction> actions, IEditActionArray actionArray)
      {
      foreach(var action in actions)
        {
        // Only actions whose Availability includes the ViewRMBMenu flag are shown. A parent
        // without the flag is skipped along with all its children, even children that have the
        // flag.
        if ((action.Availability & InPlaceActionAvailability.ViewRMBMenu) != InPlaceActionAvailability.ViewRMBMenu)
          continue;
        if (action.HasChildren)
          {
          IEditActionSubMenu subMenu = actionArray.CreateEditActionSubMenu (EditActionPriority.Default, action.ActionName);
          // The submenu is passed in as the target array, so it is filled by the recursion before
          // it is added to its parent.
          addActionsToArray (action.Children, subMenu);
          actionArray.AddEditAction(subMenu);
          }
        else
          actionArray.AddEditAction(actionArray.CreateEditAction(EditActionPriority.Default, action.ActionName, true,
                                      EditActionMenuMark.None, action.OnMenuClick, action.IconName));
        }
      }

    public void TestPath (DPoint3d worldPoint, IViewport viewPort, IHitPath path, IEditActionArray actionArray)
      {
      if (null == path) 
        return;
      var actions = ObjectHandlerManager.Instance.GetObjectActions (path);
      if (null == actions || 0 == actions.Count)
        return;

      addActionsToArray (actions, actionArray);
      }
    }
  }
