// SelectAssembly: picks a sign element in the drawing and hands the name of its assembly to the panel (declared
// nowhere in 099; written from MainAssembly's select-assembly image, which installs it with its AssemblySelected
// callback). A panel, post, connector or label leads to its assembly as ElementUtility finds it.
using System;
using Bentley.DgnPlatformNET;
using Bentley.Interop.MicroStationDGN;
using Common;
using Element = Bentley.Interop.MicroStationDGN.Element;

namespace BraviLia
{
    /// <summary>
    /// Locate command for picking one sign element. It stays active until a pick succeeds or the
    /// user resets, and only Accept hands a result on.
    /// </summary>
    internal class SelectAssembly : ILocateCommandEvents
    {
        /// <summary>
        /// Receives the assembly's name. If it is null, Accept still ends the command but reports
        /// nothing.
        /// </summary>
        private readonly AssemblySelected onSelected;

        /// <summary>
        /// Private, so the only way to make an instance is InstallNewInstance, which starts it at
        /// once.
        /// </summary>
        private SelectAssembly(AssemblySelected onSelected)
        {
            this.onSelected = onSelected;
        }

        public static void InstallNewInstance(AssemblySelected onSelected)
        {
            // StartLocate makes this new instance the active command, ending whatever command ran
            // before.
            SignsApp.microstation.CommandState.StartLocate(new SelectAssembly(onSelected));
        }

        public void Accept(Element e, ref Point3d Point, View View)
        {
            try
            {
                // The COM element's 64-bit id is looked up again in the active model, because
                // ElementUtility takes the DgnPlatform element, not the COM one.
                long id = e.ID64;
                var element = SignsApp.GetActiveDgnModel().FindElementById(new ElementId(ref id));
                var assemblyElement = ElementUtility.FindAssemblyElementForElement(element, PeltelinSigns.FindConnectorItemTypeInActiveDgnModel());
                // With no assembly found, the message shows and the locate keeps running, so the
                // user can pick again.
                if (assemblyElement == null)
                {
                    Active.InfoMessage("The selected element belongs to no sign assembly.");
                    return;
                }
                // The name is reported before the default command starts. If the lookup or the
                // callback throws, the catch only logs it and the locate stays active.
                onSelected?.Invoke(new AssemblyItemType(assemblyElement).Name);
                SignsApp.microstation.CommandState.StartDefaultCommand();
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }

        public void LocateFailed()
        {
            // After a miss the same instance is restarted, so the callback is kept and the user
            // can try again.
            SignsApp.microstation.CommandState.StartLocate(this);
        }

        public void LocateFilter(Element Element, ref Point3d Point, ref bool Accepted)
        {
            // Only elements of these five sign kinds can be picked, so Accept never sees any other
            // element.
            Accepted = SignsItemTypeLibrary.IsAssemblyElement(Element) || SignsItemTypeLibrary.IsPanelElement(Element) || SignsItemTypeLibrary.IsPostElement(Element)
                || SignsItemTypeLibrary.IsConnectorElement(Element) || SignsItemTypeLibrary.IsLabelElement(Element);
        }

        public void LocateReset()
        {
            // Reset ends the pick without calling the callback.
            SignsApp.microstation.CommandState.StartDefaultCommand();
        }

        public void Cleanup()
        {
        }

        public void Start()
        {
            SignsApp.microstation.ShowCommand("Select Assembly");
            SignsApp.microstation.ShowPrompt("Select Sign Element");
        }

        public void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
        }
    }
}
