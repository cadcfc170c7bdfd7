/*
 * Describes one menu or toolbar action bound to an object space and an object key, together with
 * its display options (availability, group, priority, icon, text) and optional child actions.
 * Clicking runs the action delegate through ObjectHandlerManager and then disposes the object
 * space, unless DelayDispose has been set. Constructors that take a parent attach the new action
 * to that parent's Children, which builds a tree of actions.
 */
using System.Collections.Generic;
using Bentley.RalmeNo.Objects.Encapsulation;

namespace Bentley.RalmeNo.Objects.Presentation
   {
   /// <summary>
   /// A functor that gets a checked state.
   /// </summary>
      public delegate bool CheckedStateFunction(ObjectKey keyObject);

      /// <summary>
      /// Represents an action that can be performed.
      /// </summary>
      public class InPlaceAction :System.IDisposable
         {
         #region Member Variables

         private string m_actionName;
         private IObjectSpace m_objectSpace;
         private CheckedStateFunction m_checkedStateFunction;
         private string m_iconName;
         private IList<InPlaceAction> m_childActions;
         /// <summary>
         /// Right-mouse-button menus only, unless the icon constructor or a caller changes it.
         /// </summary>
         private InPlaceActionAvailability m_availability = InPlaceActionAvailability.AllRMBMenus;
         private bool m_actionAddsChilren = false;
         private bool m_delayDispose = false;
         private bool m_actionRemovesOwner = false;
         private string m_text = string.Empty;
         /// <summary>
         /// Starts in group 1 with group priority 0.
         /// </summary>
         private uint m_group = 1;
         private uint m_groupPriority;

         #endregion

         #region Constructors

         /// <summary>
         /// Every public constructor chains here, so Children is never null.
         /// </summary>
         private InPlaceAction()
            {
            m_childActions = new List<InPlaceAction> ();
            }
         
         public InPlaceAction (string actionName, ActionFunction actionFunction, IObjectSpace objectSpace, ObjectKey ecKey)
            : this ()
            {
            m_actionName = actionName;
            // The delegate is stored through the protected property; only this class can read it
            // back.
            ActionFunction = actionFunction;
            Key = ecKey;
            m_objectSpace = objectSpace;
            }

         /// <summary>
         /// parent must not be null; the new action is appended to parent's children during
         /// construction.
         /// </summary>
         public InPlaceAction (string actionName, ActionFunction actionFunction, IObjectSpace objectSpace, ObjectKey ecKey, InPlaceAction parent)
            : this (actionName, actionFunction, objectSpace, ecKey)
            {
            parent.AddChild (this);
            }

         public InPlaceAction (string actionName, ActionFunction actionFunction, IObjectSpace objectSpace, ObjectKey ecKey, string iconName)
            : this (actionName, actionFunction, objectSpace, ecKey)
            {
            m_iconName = iconName;
            // A non-empty icon makes the action available everywhere, including toolbars; a null
            // or empty icon keeps the default availability.
            if (!string.IsNullOrEmpty (m_iconName))
               m_availability = InPlaceActionAvailability.Everywhere; // IN toolbar, works only with images
            }

         public InPlaceAction (string actionName, ActionFunction actionFunction, CheckedStateFunction checkedStateFunction, IObjectSpace objectSpace, ObjectKey ecKey)
            : this (actionName, actionFunction, objectSpace, ecKey)
            {
            m_checkedStateFunction = checkedStateFunction;
            }

         /// <summary>
         /// Chains through the icon constructor, so availability is set before the action is
         /// attached to parent.
         /// </summary>
         public InPlaceAction (string actionName, ActionFunction actionFunction, IObjectSpace objectSpace, ObjectKey ecKey, string iconName, InPlaceAction parent)
            : this (actionName, actionFunction, objectSpace, ecKey, iconName)
            {
            parent.AddChild (this);
            }
         #endregion

         public bool DelayDispose
            {
            get { return m_delayDispose; }
            set { m_delayDispose = value; }
            }

         public IObjectSpace ObjectSpace
            {
            get { return m_objectSpace; }
            }

         public override string ToString ()
            {
            return ActionName;
            }

         /// <summary>
         /// Runs the action and then disposes the object space the action holds, unless
         /// DelayDispose is true, in which case disposal is left to the holder of the action.
         /// </summary>
         public void OnMenuClick()
            {
            DoAction ();
            if (!m_delayDispose)
               {
               m_objectSpace.Dispose ();
               }
            }

         public void OnMenuClick (object o, System.EventArgs e)
            {
            // The delegate captures the sender and reads the button text only when invoked; a
            // sender that is not a ToolStripButton yields an empty string.
            ObjectSpaceEncapsulation.CurrentTool = new ObjectSpaceEncapsulation.CurrentToolDelegate (() =>
            {
               System.Windows.Forms.ToolStripButton button = o as System.Windows.Forms.ToolStripButton;
               if (null != button)
                  return button.Text;
               return string.Empty;
            });

            DoAction ();
            if (!m_delayDispose)
               {
               m_objectSpace.Dispose ();
               }
            }

         /// <summary>
         /// Returns false when no checked-state function is set; otherwise the function is asked
         /// for this action's key.
         /// </summary>
         public bool GetCheckedState ()
            {
               if (this.CheckedStateFunction != null)
                  return this.CheckedStateFunction (this.Key);
               else
                  return false;
            }

         private void AddChild (InPlaceAction child)
            {
            m_childActions.Add (child);
            }

         /// <summary>
         /// If an action makes children are shown in the Navigator tree.
         /// </summary>
         public bool ActionAddsChildrenToNavTree
            {
            get { return m_actionAddsChilren; }
            set { m_actionAddsChilren = value; }
            }

         /// <summary>
         /// If an action removes the owner, the owner is removed from the tree.
         /// </summary>
         public bool ActionRemovesOwner
            {
            get { return m_actionRemovesOwner; }
            set { m_actionRemovesOwner = value; }
            }

         /// <summary>
         /// Defines where the menu item can be used, tool tip only, in the RMB, or in the toolboxes.
         /// Default is AllRMBMenus
         /// </summary>
         public virtual InPlaceActionAvailability Availability
            {
            get { return m_availability; }
            set { m_availability = value; }
            }

         public IList<InPlaceAction> Children
            {
            get { return m_childActions; }
            }

         public bool HasChildren
            {
            get { return m_childActions.Count > 0; }
            }

         /// <summary>
         /// Calls the stored delegate with the bound object space and key, wrapped in
         /// ManagedVoidCallBack with a second argument of true.
         /// </summary>
         public void DoAction ()
            {
            ObjectHandlerManager.Instance.ManagedVoidCallBack
               (
                    () =>
                    {
                       ActionFunction (m_objectSpace, Key);
                    },
                    true
               );
            }

         /// <summary>
         /// Subclasses may replace the delegate, but only this class can invoke it.
         /// </summary>
         protected ActionFunction ActionFunction {private get; set;}

         /// <summary>
         /// Gets or sets the check state function.
         /// </summary>
         public CheckedStateFunction CheckedStateFunction
            {
            get { return m_checkedStateFunction; }
            set { m_checkedStateFunction = value; }
            }

         /// <summary>
         /// Gets or sets the Group of the Menu, can be the Top, Middle or End Group.
         /// </summary>
         public uint Group
            {
            get { return m_group; }
            set { m_group = value; }
            }

         /// <summary>
         /// Gets or sets the priority of the group. Tools are to be placed after the most important group.
         /// </summary>
         public uint GroupPriority
            {
            get { return m_groupPriority; }
            set { m_groupPriority = value; }
            }

         /// <summary>
         /// Gets the name of the action.
         /// </summary>
         public string ActionName
            {
            get { return m_actionName; }
            }

         /// <summary>
         /// Assigned only in the constructor and passed to both the action and the checked-state
         /// function.
         /// </summary>
         private ObjectKey Key
            {
            get;
            }

         public string IconName
            {
            get { return m_iconName; }
            }

         public string Text
            {
            get { return m_text; }
            set { m_text = value; }
            }

         /// <summary>
         /// Disposes the bound object space. OnMenuClick also does this unless DelayDispose is set.
         /// </summary>
         public void Dispose ()
            {
            m_objectSpace.Dispose ();
            }
         }
   }
