using System;
using System.Collections.Generic;
using Bentley.EC.Presentation.View;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.UI;
using Bentley.ECSystem.Session;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.UI.Controls
{
    /// <summary>
    /// What an <see cref="ECGridPropertyEditor"/> asks of the application that hosts it: the instances and classes an
    /// object shows as a grid row, the object behind a row, and what to do on the editor's buttons and menus.
    /// </summary>
    public interface IECGridPropertyEditorController
    {
        event ObjectSpaceChangedHandler ObjectSpaceChanged;
        event EventHandler UndoRedoFinished;

        IObjectSpace ActiveObjectSpace { get; }

        IECInstance GetPropertiesForECGrid(object ecObject, IList<IECClass> ecClassList, out ECInstanceList allInstances);
        object GetObject(IECInstance instance);
        PresentationFilterReturnValue ShouldDisplayProperty(IECPropertyValue propertyValue, ECInstanceListSet instanceListSet);
        PresentationFilterReturnValue FilterProperty(string requestor, string controlType, string propertyEnabler, string category, string stateFileName, IECPropertyValue propertyValue, ECInstanceListSet instanceListSet);
        ECSession GetECSession();
        void OnRowSelected(int index);
        void OnColumnLayoutChanged();
        void OnRenameColumn(string oldColumnName, string newColumnName);
        void OnColumnMenuRequested(object sender, MenuEventArgs e);
        void OnInteractiveSelectionClick(string columnName, LightweightInstance instance);
        bool OnActiveDeactivateRuleClick();
        void OnPaste(object[] copiedObjects);
        IECInstance OnNewItemSelected();
        void OnGridItemsReloaded();
        void DeleteItems(List<object> items);
        void OnInstantUpdatesClick(bool instantUpdates, IList<ECInstanceList> allInstances, IList<bool> parentInstanceIsDirty);
        void ShutDownController();
    }
}
