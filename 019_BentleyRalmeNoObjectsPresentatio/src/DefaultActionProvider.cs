/*
 * Supplies the default in-place action for any object key: a Properties entry that runs the
 * "ELEMENT INFO DIALOG INIT" key-in. GetInPlaceActionList only appends to the caller's list, so
 * its entry sits alongside actions added by other providers.
 */
namespace Bentley.RalmeNo.Objects.Presentation
{
    #region Using

    using Bentley.RalmeNo.LinearGeometry;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.Application;
    using Bentley.RalmeNo.Objects.Application.MetaData;
    using Bentley.RalmeNo.Objects.Data;
    using Bentley.RalmeNo.Objects.Presentation;
    using Bentley.RalmeNo.Objects.Presentation.CMD;
    using Bentley.RalmeNo.ResourceManager;
    using Bentley.RalmeNo.Graphics;
    using Bentley.RalmeNo.Graphics.ElementHandlers;
    using Bentley.RalmeNo.CadSystem;
    using Bentley.RalmeNo.CadSystem.ElementHandlers;
    using Bentley.RalmeNo.CadSystem.ElementHandlers.Graphics;
    using Bentley.RalmeNo.CadSystem.ElementHandlers.Tools;
    using Bentley.RalmeNo.Formatting;
    using Bentley.GeometryNET;
    using Bentley.ECObjects;
    using Bentley.ECObjects.Instance;
    using Bentley.ECObjects.Schema;
    using Bentley.ECObjects.XML;
    using Bentley.ECSystem;
    using Bentley.EC.Controls;
    using Bentley.EC.Persistence;

    using System;
    using System.Collections.Generic;

    #endregion

    internal class DefaultActionProvider
    {
        internal DefaultActionProvider()
        {
        }

        /// <summary>
        /// Return the list of default actions for Navigate and Properties manipulator.
        /// </summary>
        /// <param name="inPlaceActionList">List of returned actions</param>
        /// <param name="objectSpace">Object space</param>
        /// <param name="ecKey">EC instance key</param>
        public void GetInPlaceActionList(List<InPlaceAction> inPlaceActionList, IObjectSpace objectSpace, ObjectKey ecKey)
        {
            // Binds the key-in to this object space and key; only the menu label is looked up
            // through StringLocalizer.
            InPlaceAction action = new InPlaceKeyInAction("ELEMENT INFO DIALOG INIT", StringLocalizer.Instance.GetLocalizedString("Properties"), objectSpace, ecKey, "Properties");
            // Setting AllRMBMenus puts the Properties entry in every right-click menu rather than
            // limiting where it appears.
            action.Availability = InPlaceActionAvailability.AllRMBMenus;
            // There is no duplicate check, so calling this twice on the same list adds two
            // Properties entries.
            inPlaceActionList.Add(action);
        }
    } //end of DefaultActionProvider 
}
