/*
 * Tool that lets the user pick an alignment and passes it to a callback. OnPostLocate accepts only
 * elements that Common.AlignmentUtility can turn into an alignment, and gives a reason for each
 * rejection. On a data click, OnDataButton repeats the locate and also requires the alignment's
 * name to be in AlignmentNames. It then invokes the callback and exits. A reset click clears
 * highlights and exits, and the Control modifier key re-runs SetupForLocate once something is in
 * the agenda.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;

using Bentley.MstnPlatformNET;


namespace Signals.Draw
{
    /// <summary>
    /// Macro to select only a valid alignment
    /// </summary>
    public class SelectAlignment : DgnElementSetTool
    {
        /// <summary>
        /// Key code compared in OnModifierKeyTransition.
        /// </summary>
        private const int ControlKey = 8;

        /// <summary>
        /// Starts false and is set to true by SetupForLocate once the agenda holds an element.
        /// </summary>
        private bool UserFinishedSelectingElements { get; set; }
        /// <summary>
        /// Read once when the tool is created; OnDataButton accepts only alignments whose Name is
        /// in this list.
        /// </summary>
        private List<string> AlignmentNames { get; } = Common.AlignmentUtility.AlignmentNames;

        /// <summary>
        /// Receives the chosen alignment; a null callback is skipped.
        /// </summary>
        private AlignmentSelected OnAlignmentSelected = null;

        public SelectAlignment()
            : base(0, 0)
        {
            UserFinishedSelectingElements = false;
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

        public override StatusInt OnElementModify(Element element)
        {
            // Selected elements are never modified; the tool only reports them through the
            // callback.
            return StatusInt.Error;
        }

        protected override bool WantDynamics()
        {
            return true;
        }

        protected override bool IsModifyOriginal()
        {
            return false;
        }

        /// <summary>
        /// Highlights are removed from the whole drawing before exiting, so nothing stays
        /// highlighted after a cancel.
        /// </summary>
        protected override bool OnResetButton(DgnButtonEvent ev)
        {
            ElementUtility.RemoveAllHighlightsFromDrawing();
            ExitTool();
            return true;
        }

        /// <summary>
        /// Reacts only to ControlKey, and only once the agenda has at least one element. It then
        /// refreshes the prompt and returns true to mark the key as handled.
        /// </summary>
        protected override bool OnModifierKeyTransition(bool wentDown, int key)
        {
            if (key != ControlKey) return false;
            if (ElementAgenda.GetCount() < 1) return false;
            SetupForLocate();

            return true;
        }

        /// <summary>
        /// A null event counts as wanting more locates; otherwise more are wanted only while
        /// Control is held.
        /// </summary>
        protected override bool WantAdditionalLocate(DgnButtonEvent ev)
        {
            if (ev == null)
                return true;

            return ev.IsControlKey;
        }

        protected override void SetupAndPromptForNextAction()
        {
            SetupForLocate();
        }

        protected override bool SetupForModify(DgnButtonEvent ev, bool isDynamics)
        {
            // Nothing can be modified or accepted while the agenda is empty.
            if (ElementAgenda.GetCount() < 1)
                return false;
            return true;
        }

        /// <summary>
        /// Each check that fails returns false and keeps the tool running. The checks are: no hit,
        /// no element under the cursor, not an alignment, or a name not in AlignmentNames. Contains
        /// uses ordinal, case-sensitive string equality.
        /// </summary>
        protected override bool OnDataButton(DgnButtonEvent ev)
        {

            HitPath hitPath = DoLocate(ev, true, 0);
            if (hitPath == null)
                return false;

            Element element = hitPath.GetCursorElement();
            if (element == null)
                return false;

            var alignment = Common.AlignmentUtility.CreateFromElement(element);
            if (null == alignment)
                return false;

            if (!AlignmentNames.Contains(alignment.Name))
                return false;

            OnAlignmentSelected?.Invoke(alignment);

            ExitTool();
            return true;
        }

        /// <summary>
        /// Does not check names, so an alignment missing from AlignmentNames can still be located
        /// here but is refused by OnDataButton.
        /// </summary>
        protected override bool OnPostLocate(HitPath hitPath, out string cantAcceptReason)
        {
            cantAcceptReason = string.Empty;
            if (hitPath == null)
            {
                cantAcceptReason = "HitPath is null.";
                return false;
            }

            var pathCount = hitPath.Count;
            var element = hitPath.GetCursorElement();

            if (element == null)
            {
                cantAcceptReason = "There is no element at cursor.";
                return false;
            }

            var alignment = Common.AlignmentUtility.CreateFromElement(element);
            if (null == alignment)
            {
                cantAcceptReason = "This is not an alignment element.";
                return false;
            }
            return true;
        }

        protected override bool OnInstall()
        {
            // Elements come only from picking, not from a selection set or fence.
            SetElementSource(DgnElementSetTool.ElementSource.Pick);
            return true;
        }

        protected override void OnRestartTool()
        {
            // A restart keeps the same callback.
            InstallNewInstance(OnAlignmentSelected);
        }

        /// <summary>
        /// With an empty agenda, the prompt is "Select alignment" and snapEnabled is true. With any
        /// element in the agenda, the flag is set first, so the prompt is "Accept signal" and
        /// snapEnabled is false.
        /// </summary>
        protected void SetupForLocate()
        {
            var prompt = string.Empty;
            var snapEnabled = true;
            if (ElementAgenda.GetCount() < 1)
            {
                prompt = "Select alignment";
                snapEnabled = true;
            }
            else
            {
                UserFinishedSelectingElements = true;
                if (UserFinishedSelectingElements)
                {
                    prompt = "Accept signal";
                    snapEnabled = false;
                }
                else
                {
                    prompt = "Select next signal or accept";
                    snapEnabled = true;
                }
            }

            // AccuSnap always takes the opposite of the locate cursor. With an empty agenda the
            // locate cursor is on and AccuSnap is off; with a non-empty agenda it is the reverse.
            AccuSnap.SnapEnabled = !snapEnabled;
            SetLocateCursor(snapEnabled);
            NotificationManager.OutputPrompt(prompt);
        }

        public static void InstallNewInstance(AlignmentSelected onAlignmentSelected)
        {
            var tool = new SelectAlignment();
            // The callback is stored before InstallTool, so it is already set when install-time
            // overrides run.
            tool.OnAlignmentSelected = onAlignmentSelected;
            tool.InstallTool();
        }
    }
}
