/*
 * Interactive picking tool that lets the user click an alignment and then hands it to a callback.
 * InstallNewInstance creates the tool, stores the callback and installs the tool. During locate,
 * OnPostLocate rejects elements that cannot become an alignment. OnDataButton converts the picked
 * element, checks its name, calls the callback and exits. The tool never modifies elements, and a
 * reset clears highlights and exits without calling back.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Common;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.RalmeNo.GeometryModel.SDK;

namespace Common
{
    /// <summary>
    /// Callback type that receives the alignment the user picked.
    /// </summary>
    public delegate void AlignmentSelected( Alignment x );

    public class SelectAlignment : DgnElementSetTool
    {
        private AlignmentSelected OnAlignmentSelected;
        /// <summary>
        /// Read once when the tool object is constructed, and a restart builds a new instance,
        /// which reloads the names.
        /// </summary>
        List<string> AlignmentNames { get; } = AlignmentUtility.GetAlignmentNames(false);
        /// <summary>
        /// Contructor
        /// </summary>
        public SelectAlignment() : base(0, 0)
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
        /// Returns Error so that a located element is never changed.
        /// </summary>
        public override StatusInt OnElementModify(Element element)
        {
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
        protected override bool OnResetButton(DgnButtonEvent ev)
        {
            ElementUtility.RemoveAllHighlightsFromDrawing();
            ExitTool();
            return true;
        }
        /// <summary>
        /// Only key code 8 is handled, and only when the agenda holds something; it then refreshes
        /// the prompt and the cursor.
        /// </summary>
        protected override bool OnModifierKeyTransition(bool wentDown, int key)
        {
            if (8 != key) // deliberately not using BentleyApi.TMSCTRLCODE_CONTROL
                return false;

            if (ElementAgenda.GetCount() < 1)
                return false;

            SetupForLocate();
            return true;
        }
        /// <summary>
        /// A null event asks for another locate; otherwise another locate happens only while the
        /// control key is held.
        /// </summary>
        protected override bool WantAdditionalLocate(DgnButtonEvent ev)
        {
            if (null == ev)
                return true;

            return ev.IsControlKey;
        }
        protected override void SetupAndPromptForNextAction()
        {
            SetupForLocate();
        }
        protected override bool SetupForModify(DgnButtonEvent ev, bool isDynamics)
        {
            if (ElementAgenda.GetCount() < 1)
                return false;

            return true;
        }
        /// <summary>
        /// Any failed step returns false and leaves the tool running, so the user can click again.
        /// </summary>
        protected override bool OnDataButton(DgnButtonEvent ev)
        {
            HitPath hitPath = DoLocate(ev, true, 0);
            if (null == hitPath)
                return false;
            Element element = hitPath.GetCursorElement();
            if (null == element)
                return false;

            Alignment alignment = AlignmentUtility.CreateFromElement(element);
            if(null == alignment)
                return false;
            // Alignments whose name is not in the list read at construction are ignored.
            if( ! AlignmentNames.Contains(alignment.Name) )
                return false;
            // The callback must be set, because it is called without a null check.
            OnAlignmentSelected(alignment);
            ExitTool();
            return true;
        }
        /// <summary>
        /// Gives a reason when the hit has no element or when the element cannot be made into an
        /// alignment.
        /// </summary>
        protected override bool OnPostLocate(HitPath hitPath, out string cantAcceptReason)
        {
            cantAcceptReason = string.Empty;

            if (null == hitPath)
            {
                cantAcceptReason = "HitPath is null.";
                return false;
            }
            int actual = hitPath.Count;
            Element element = hitPath.GetCursorElement();
            if (null == element)
            {
                cantAcceptReason = "There is no element at cursor.";
                return false;
            }

            Alignment alignment = AlignmentUtility.CreateFromElement(element);
            if (null == alignment)
            {
                cantAcceptReason = "This is not an alignment element.";
                return false;
            }
            return true;
        }
        protected override bool OnInstall()
        {
            SetElementSource(ElementSource.Pick);
            return true;
        }
        /// <summary>
        /// Installs a fresh instance with the same callback.
        /// </summary>
        protected override void OnRestartTool()
        {
            InstallNewInstance(OnAlignmentSelected);
        }
        /// <summary>
        /// With an empty agenda, the prompt asks for an alignment with the locate cursor on and
        /// AccuSnap off; otherwise the reverse applies.
        /// </summary>
        protected void SetupForLocate()
        {
            string prompt = string.Empty;
            bool wantLocateCursor = true;

            if (ElementAgenda.GetCount() < 1)
            {
                prompt = "Select alignment";
                wantLocateCursor = true;
            }
            else
            {
                prompt = "Accept signal";
                wantLocateCursor = false;
            }

            AccuSnap.SnapEnabled = !wantLocateCursor;
            SetLocateCursor(wantLocateCursor);
            NotificationManager.OutputPrompt(prompt);
        }
        public static void InstallNewInstance(AlignmentSelected onAlignmentSelected  )
        {
            SelectAlignment tool  = new SelectAlignment();
            tool.OnAlignmentSelected = onAlignmentSelected;
            tool.InstallTool();
        }
    }
}
