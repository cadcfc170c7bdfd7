/*
 * Reads and writes parameters of parametric cell elements by the label shown to users, and brings
 * parametric cell definitions from attached cell libraries into the active file. Each accessor
 * resolves the label to a parameter definition on the cell's definition and uses its access string
 * to find the value on the cell's parameter instance. Writes then queue the change on the element.
 * CreateCellDefination reuses a definition already in the active file. Otherwise it finds a
 * library named after the cell through LocateCellModel and asks that model's component handler to
 * create the definition.
 */
using System;
using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;
using static Bentley.MstnPlatformNET.InteropServices.Utilities;

namespace Signals
{
    public class ParametricCellUtility
    {
        /// <summary>
        /// Get a parameter value 
        /// </summary>
        /// <param name="cellElement"></param>
        /// <param name="name"></param>
        /// <param name="value"></param>
        public static void GetParameterValue(ParametricCellElement cellElement, String name, out double value)
        {
            // The out value stays 0 when the cell is null or no parameter has this label, so a
            // missing parameter reads the same as zero.
            value = 0;
            if (cellElement == null)
                return;
            ParametricCellDefinitionElement definition = cellElement.CellDefinition;
            List<ParameterDefinition> parameterDefinitions = definition.ParameterDefinitions as List<ParameterDefinition>;
            // Parameters are matched by DisplayLabel, case-sensitively, and the first match wins
            // if labels repeat.
            ParameterDefinition definition2 = parameterDefinitions.Find(item => item.DisplayLabel == name);
            if (definition2 == null)
                return;
            IDgnECInstance cellLibraryParameters = cellElement.Parameters as IDgnECInstance;
            // The definition's AccessString is the key into the cell's parameter instance.
            Bentley.ECObjects.Instance.IECPropertyValue value2 = cellLibraryParameters.FindPropertyValue(definition2.AccessString, false, false, false, true);
            value = value2.DoubleValue;
        }
        /// <summary>
        /// Set a parameter value 
        /// </summary>
        /// <param name="cellElement"></param>
        /// <param name="name"></param>
        /// <param name="value"></param>
        public static void SetParameterValue(ParametricCellElement cellElement, String name, double value)
        {
            if (cellElement == null)
                return;
            ParametricCellDefinitionElement definition = cellElement.CellDefinition;
            List<ParameterDefinition> parameterDefinitions = definition.ParameterDefinitions as List<ParameterDefinition>;
            ParameterDefinition definition2 = parameterDefinitions.Find(item => item.DisplayLabel == name);
            if (definition2 == null)
                return;
            IDgnECInstance cellLibraryParameters = cellElement.Parameters as IDgnECInstance;
            Bentley.ECObjects.Instance.IECPropertyValue value2 = cellLibraryParameters.FindPropertyValue(definition2.AccessString, false, false, false, true);
            // Changing the property value does not touch the element by itself: ScheduleChanges
            // queues the edited instance on the cell element, and nothing here writes the element
            // back to the model.
            value2.DoubleValue = value;
            cellLibraryParameters.ScheduleChanges(cellElement);
        }
        /// <summary>
        /// Uses the same lookup as SetParameterValue but stores the value through IntValue.
        /// </summary>
        public static void SetParameter(ParametricCellElement cellElement, String name, Int32 value)
        {
            if (cellElement == null)
                return;
            ParametricCellDefinitionElement definition = cellElement.CellDefinition;
            List<ParameterDefinition> parameterDefinitions = definition.ParameterDefinitions as List<ParameterDefinition>;
            ParameterDefinition definition2 = parameterDefinitions.Find(item => item.DisplayLabel == name);
            if (definition2 == null)
                return;
            IDgnECInstance cellLibraryParameters = cellElement.Parameters as IDgnECInstance;
            Bentley.ECObjects.Instance.IECPropertyValue value2 = cellLibraryParameters.FindPropertyValue(definition2.AccessString, false, false, false, true);
            value2.IntValue = value;
            cellLibraryParameters.ScheduleChanges(cellElement);
        }
        /// <summary>
        /// Uses the same lookup again and stores the value through StringValue.
        /// </summary>
        public static void SetParameter(ParametricCellElement cellElement, String name, String value)
        {
            if (cellElement == null)
                return;
            ParametricCellDefinitionElement definition = cellElement.CellDefinition;
            List<ParameterDefinition> parameterDefinitions = definition.ParameterDefinitions as List<ParameterDefinition>;
            ParameterDefinition definition2 = parameterDefinitions.Find(item => item.DisplayLabel == name);
            if (definition2 == null)
                return;
            IDgnECInstance cellLibraryParameters = cellElement.Parameters as IDgnECInstance;
            Bentley.ECObjects.Instance.IECPropertyValue value2 = cellLibraryParameters.FindPropertyValue(definition2.AccessString, false, false, false, true);
            value2.StringValue = value;
            cellLibraryParameters.ScheduleChanges(cellElement);
        }
        /// <summary>
        /// Search all known cell libraries for the named cell.
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        private static DgnModel LocateCellModel(String name)
        {
            CellLibraryOptions filterOptions = (CellLibraryOptions.ModifyFirst | CellLibraryOptions.ModifyUnloaded | CellLibraryOptions.ModifyUnloadedReference);

            // CellLibraryCollection which returns all attached cell libraries.
            CellLibraryCollection cellLibraryCollection = new CellLibraryCollection(filterOptions);
            DgnModel model = null;
            foreach (CellLibraryInfo cellLibraryInfo in cellLibraryCollection)
            {
                // Shows an info message with the name of each library visited before the match.
                MessageCenter.Instance.ShowInfoMessage(cellLibraryInfo.Name, cellLibraryInfo.Name, false);
                // A match is a library whose name equals the cell name exactly; the model with
                // that same name is then loaded as a root model from the library's file.
                if (name.Equals(cellLibraryInfo.Name))
                {
                    Bentley.DgnPlatformNET.StatusInt status;
                    model = cellLibraryInfo.File.LoadRootModelById(out status, cellLibraryInfo.File.FindModelIdByName(cellLibraryInfo.Name), true, false, true);
                    // The search stops at the first matching library, and null is returned if none
                    // match.
                    break;
                }
            }
            return model;
        }
        public static ParametricCellDefinitionElement CreateCellDefination(String cellName)
        {
            DgnFile file = Session.Instance.GetActiveDgnFile(); // The file you want to save the cell definition element in.
            DgnModel dgnModel = Session.Instance.GetActiveDgnModel();
            // An existing definition in the active file is returned at once, so repeated calls do
            // not convert the cell again.
            ParametricCellDefinitionElement cellDefinition = ParametricCellDefinitionElement.FindByName(cellName, file);
            if (cellDefinition != null)
                return cellDefinition;
            DgnModel cellLibraryModel = LocateCellModel(cellName); // The cell library model containing the parametric cell to convert.
            if (cellLibraryModel == null)
            {
                MessageCenter.Instance.ShowErrorMessage("Not found cell", null, true);
                return null;
            }
            DgnComponentDefinitionHandler cellModelHandler = DgnComponentDefinitionHandler.GetForModel(cellLibraryModel);
            // The component handler of the library model creates the definition in the active
            // file, and on success the definition is looked up again by name so it can be
            // returned.
            Bentley.DgnPlatformNET.ParameterStatus status = cellModelHandler.DefinitionModelHandler.CreateCellDefinition(file);
            if (status == Bentley.DgnPlatformNET.ParameterStatus.Success)
                cellDefinition = ParametricCellDefinitionElement.FindByName(cellName, file);
            else
            {
                // Errors are shown in the message center and null is returned, here and also when
                // no library matched.
                MessageCenter.Instance.ShowErrorMessage("Error Creating cellDef", null, true);
                return null;
            }
            return cellDefinition;
        }
        public static void AttachCellLibrary(String cellLibraryName)
        {
            ComApp.AttachCellLibrary(cellLibraryName, Bentley.Interop.MicroStationDGN.MsdConversionMode.msdConvertOnlyReferenced);
        }

    }
}
