using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects.Presentation
    {
    /// <summary>
    /// Action used to add a Separator
    /// </summary>
    /// <remarks>
    /// Represents user actions that can be performed on a cif arrangement
    /// </remarks>
    public class ActionSeparator : Action
        {

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="groupPriority">Whether this menu option show up before others</param>
        /// <param name="parentAction">Represents a menu option that which may contain other menu options</param>
        public ActionSeparator(uint groupPriority, Action parentAction) : base("-", null, 0, groupPriority, parentAction, null, new DummyActionGen(), false)
            {
            }

        /// <summary>
        /// Required implementation for abstract class
        /// </summary>
        protected override void DoIt()
            {
            }

        /// <summary>
        /// Just empty helper class to provide an implementation of the interface
        /// </summary>
        private class DummyActionGen : IActionGenerator
            {
            /// <summary>
            /// Returns zero and leaves the list untouched, so a separator never contributes child
            /// actions.
            /// </summary>
            int IActionGenerator.GetActionList(object nodeIn, IList<Action> actionArrayOut)
                {
                return 0;
                }

            int IActionGenerator.GetMultiActionList(IList<NavObject> nodesIn, IList<Action> actionArrayOut)
                {
                return 0;
                }
            }
        }
    }
