/*
 * Lets the user pick one element carrying a pay item item type and turns its pay item number and
 * description into a PavementMarking through the pay item database. OnPostLocate filters
 * candidates to such elements. OnDataButton locates again at the click, looks up the marking via
 * GetPavementMarking, passes it and the data point to the StripeSelected callback, then exits. The
 * callback is supplied to InstallNewInstance, and OnRestartTool passes it to each new instance.
 * Reset clears highlights and leaves the tool.
 */
using System;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Common;
using Aashto;

namespace PavementMarkingTool
{
    /// <summary>
    /// Select a single stripe and display/set PavementMarkingData parameters
    /// </summary>
    public class SelectStripePavementMarkingTool : DgnElementSetTool
    {
        /// <summary>
        /// Callback that receives the looked-up marking and the click point; it is assigned in
        /// InstallNewInstance and carried into restarted instances by OnRestartTool.
        /// </summary>
        StripeSelected OnStripeSelected = null;

        public SelectStripePavementMarkingTool() : base(0, 0)
        {
        }

        protected override bool DoGroups()
        {
            return false;
        }

        protected override bool NeedAcceptPoint()
        {
            return true;
        }

        protected override bool NeedPointForSelection()
        {
            return false;
        }

        /// <summary>
        /// Returning Error means the picked element is never altered; the tool's result goes out
        /// through the callback in OnDataButton instead.
        /// </summary>
        public override StatusInt OnElementModify(Element element)
        {
            return StatusInt.Error;
        }

        protected override bool WantDynamics()
        {
            return true;
        }

        protected override bool OnResetButton(DgnButtonEvent ev)
        {
            // Highlights left from picking are cleared before exiting, so nothing stays lit after
            // the user abandons selection.
            ElementUtility.RemoveAllHighlightsFromDrawing();
            ExitTool();
            return true;
        }

        protected override bool OnModifierKeyTransition(bool wentDown, int key)
        {
            // Only key code 8 is handled, and only once the agenda holds an element; then
            // SetupForLocate refreshes the prompt and cursor for the accept step.
            if (8 != key)
            {
                return false;
            }

            if (ElementAgenda.GetCount() < 1)
            {
                return false;
            }

            SetupForLocate();
            return true;
        }

        protected override bool WantAdditionalLocate(DgnButtonEvent ev)
        {
            // A null event counts as wanting more locates; otherwise extra locates continue only
            // while the Control key is held.
            if (null == ev)
            {
                return true;
            }

            return ev.IsControlKey;
        }

        protected override void SetupAndPromptForNextAction()
        {
            SetupForLocate();
        }

        protected override bool SetupForModify(DgnButtonEvent ev, bool isDynamics)
        {

            // Modification can proceed only when at least one element has been located into the
            // agenda.
            if (ElementAgenda.GetCount() < 1)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Use the pay item number and pay item description to get a pavement
        /// marking from the pay item database.
        /// </summary>
        /// <param name="payItemNumber">pay item number as it appears in the pay item database</param>
        /// <param name="payItemDescription">pay item description</param>
        /// <returns>PavementMarking or null</returns>
        PavementMarking GetPavementMarking(string payItemNumber, string payItemDescription)
        {
            // Both parts of the lookup key are required; an empty number or description yields
            // null, so OnDataButton skips the callback.
            if (String.IsNullOrEmpty(payItemNumber))
            {
                return null;
            }

            if (String.IsNullOrEmpty(payItemDescription))
            {
                return null;
            }

            PayitemDatabase database = PayitemDatabase.Instance;
            if (database == null)
            {
                return null;
            }

            // Get the pay item from the database
            PayItem payItem = database.GetPayItem(payItemNumber, payItemDescription);
            if (payItem == null)
            {

                return null;
            }

            // Convert the pay item to a model item
            return new PavementMarking(payItem);
        }

        protected override bool OnDataButton(DgnButtonEvent ev)
        {
            // The element is located again at the data point rather than taken from the agenda, so
            // whatever lies under the cursor at click time decides the lookup.
            HitPath hitPath = DoLocate(ev, true, 0);
            if (hitPath == null)
            {
                return false;
            }

            Element element = hitPath.GetCursorElement();
            if (element == null)
            {
                return false;
            }

            string payItemNumber = PayItemItemTypes.GetPayItemNumber(element);
            string payItemDesc = PayItemItemTypes.GetPayItemDescription(element);

            PavementMarking pm = GetPavementMarking(payItemNumber, payItemDesc);
            // When no marking is found the tool stays installed and the click still counts as
            // handled, so the user can pick another element.
            if (pm != null)
            {
                OnStripeSelected(pm, ev.Point);
                ExitTool();
            }

            return true;
        }

        protected override bool OnPostLocate(HitPath hitPath, out string cantAcceptReason)
        {
            cantAcceptReason = string.Empty;

            if (null == hitPath)
            {
                cantAcceptReason = "HitPath is null.";
                return false;
            }

            int pathCount = hitPath.Count;
            Element element = hitPath.GetCursorElement();
            if (null == element)
            {
                cantAcceptReason = "There is no element at cursor.";
                return false;
            }

            // Only elements carrying the pay item item type pass the filter, which keeps
            // OnDataButton's lookups to stripe elements.
            if (!PayItemItemTypes.HasPayItemItemType(element))
            {
                cantAcceptReason = "This is not a stripe element.";
                return false;
            }

            // The accepted element's id is recorded in shared settings for use outside this tool.
            AppSettings.ExtraEleId = (long)element.ElementId;

            return true;
        }

        protected override bool OnInstall()
        {
            // Elements are taken from picking rather than from a selection set or fence.
            SetElementSource(ElementSource.Pick);
            return true;
        }

        protected override void OnRestartTool()
        {
            InstallNewInstance(OnStripeSelected);
        }


        protected void SetupForLocate()
        {
            string prompt = string.Empty;
            bool enableCursor = true;

            // With an empty agenda the user selects with the locate cursor; once something is
            // held, the cursor is turned off and AccuSnap snapping is turned on for the accept
            // click.
            if (ElementAgenda.GetCount() < 1)
            {
                prompt = "Select stripe";
                enableCursor = true;
            }
            else
            {
                prompt = "Accept stripe";
                enableCursor = false;
            }

            AccuSnap.SnapEnabled = !enableCursor;
            SetLocateCursor(enableCursor);
            NotificationManager.OutputPrompt(prompt);
        }

        public static void InstallNewInstance(StripeSelected onStripeSelected)
        {
            SelectStripePavementMarkingTool tool = new SelectStripePavementMarkingTool();
            // The callback is set before InstallTool so it is already in place for the first data
            // click.
            tool.OnStripeSelected = onStripeSelected;
            tool.InstallTool();
        }
    }
}
