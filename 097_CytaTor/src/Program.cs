/*
 * Loads an add-in into MicroStation that keeps its own instance in a static field and hooks empty
 * reload and unload handlers. Its selection tool is started by installing a fresh instance, which
 * asks the user to pick an element and shows the locate cursor. On a data click the tool reads the
 * picked element's level name, fetches the elements on that level through the utility filter, and
 * puts exactly those into the selection set. Reset clears the selection set.
 */
using System.Collections.Generic;
using Bentley.MstnPlatformNET;
using Bentley.DgnPlatformNET;

namespace CytaTor
{
    [AddIn(MdlTaskID = "CytaTor")]
    internal sealed class Program : AddIn
    {
        public static Program Addin = null;

        /// <summary>
        /// The static Addin field stays null until the host builds this object.
        /// </summary>
        private Program(System.IntPtr mdlDesc) : base(mdlDesc)
        {
            Addin = this;
        }

        /// <summary>
        /// Only wires the event handlers; returning 0 reports a normal start.
        /// </summary>
        protected override int Run(string[] commandLine)
        {
            ReloadEvent += new ReloadEventHandler(CytaTor_ReloadEvent);
            UnloadedEvent += new UnloadedEventHandler(CytaTor_UnloadedEvent);
            return 0;
        }

        /// <summary>
        /// Reload event handler.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="eventArgs"></param>
        void CytaTor_ReloadEvent(AddIn sender, ReloadEventArgs eventArgs)
        {
        }

        /// <summary>
        /// Unloaded event handler.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="eventArgs"></param>
        void CytaTor_UnloadedEvent(AddIn sender, UnloadedEventArgs eventArgs)
        {
        }

        protected override void OnUnloading(UnloadingEventArgs eventArgs)
        {
            // Called when MicroStation is unloading the addin
            base.OnUnloading(eventArgs);
        }

        private static System.Resources.ResourceManager resourceManager
        {
            get
            {
                return Properties.Resources.ResourceManager;
            }
        }
    }

    internal class SelectionTool1 : DgnElementSetTool
    {
        /// <summary>
        /// Both arguments are ignored; the base constructor is called with none.
        /// </summary>
        public SelectionTool1(int toolID, int toolName) : base()
        {
        }
        /// <summary>
        /// Called when: after the tool is reshighlighted after returning from a
        /// command/view operation.
        /// </summary>
        protected override void OnRestartTool()
        {
            // A restart installs a separate new tool object rather than reusing this one.
            InstallNewInstance();
        }

        /// <summary>
        /// Reports success without changing the element, so this tool never edits geometry.
        /// </summary>
        public override StatusInt OnElementModify(Bentley.DgnPlatformNET.Elements.Element element)
        {
            return StatusInt.Success;
        }

        public void InstallNewInstance()
        {
            SelectionTool1 tool = new SelectionTool1(0, 0);
            tool.InstallTool();
        }

        protected override void OnPostInstall()
        {
           NotificationManager.OutputPrompt("Select Element");

           SetLocateCursor(true);
        }

        protected override bool OnDataButton(DgnButtonEvent ev)
        {
           // A null hit means nothing was found under the cursor, and the click then leaves the
           // selection set untouched.
           HitPath hitPath = DoLocate (ev, true, 1);

           if (null != hitPath)
           {
               Bentley.DgnPlatformNET.Elements.Element elem = hitPath.GetCursorElement();

               string curLevelName = PELTELIN.Bentley.MicroStation.Connect.Utilities.PELTELINElementUtilities.GetElementLevelName(elem);

               NotificationManager.OutputPrompt("Selected Level " + curLevelName);

               // Now we have the level

               List<string> filterList = new List<string>();
               // The filter takes a list of level names, so the one name is wrapped in a
               // single-entry list.
               filterList.Add(curLevelName);

               List<Bentley.DgnPlatformNET.Elements.Element> levelElements = 
                   PELTELIN.Bentley.MicroStation.Connect.Utilities.PELTELINElementUtilities.FilterElementsByLevelName(filterList, true);

               // Select all elements found
               SelectionSetManager.EmptyAll();

               // Runs after the selection set is emptied, so any earlier selection is replaced; an
               // empty result leaves nothing selected.
               foreach (var levelElement in levelElements)
               {
                   SelectionSetManager.AddElement(levelElement, levelElement.DgnModelRef);
               }

           }

           // Returns true whether or not an element was hit.
           return true;
        }
        protected override bool OnResetButton(DgnButtonEvent ev)
        {
            SelectionSetManager.EmptyAll();

            return false; // Reset will restore the previous tool if return false
        }
    }
}
