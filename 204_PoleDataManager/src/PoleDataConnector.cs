/*
 * Reads light pole and load center item data from elements in the active MicroStation model into
 * data objects, and writes edited objects back to the same elements. Both loaders find instances
 * through GetPoleInstances and copy named properties through a COM property handler. For cell
 * header elements they also fill easting and northing, latitude and longitude when the model has a
 * named geographic coordinate system, and station and offset when an alignment name is set. The
 * station and offset come from LoadCellData, which calls GetStationOffsetValue. The push methods
 * reopen each element by its stored elementId, so the objects pushed must carry ids from the
 * active model, as the loaders supply. Progress goes to the message center, and each per-element
 * error goes to a message box without stopping the loop.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.Internal.MicroStation.DgnEC;
using Bentley.Internal.MicroStation.Elements;
using Bentley.MstnPlatformNET.InteropServices;

using PELTELIN.CADD.Bentley.Connect;
using System.Windows.Forms;

namespace PoleDataManager
{
    using Bentley.GeometryNET;
    using Bentley.Interop.MicroStationDGN;
    using Bentley.MstnPlatformNET;
    using LightPoleData;
    using System.Windows;
    using Bentley.RalmeNo.GeometryModel.SDK;
    using Bentley.RalmeNo.GeometryModel.SDK.Edit;
    using Bentley.RalmeNo.SDK.Edit;
    using Utilities = Bentley.MstnPlatformNET.InteropServices.Utilities;

    /// <summary>
    /// Holds only static methods and no fields, so every call reads the active model, file and
    /// session as they are at that moment.
    /// </summary>
    internal class PoleDataConnector
    {
        /// <summary>
        /// Get list of PoleLoadCenters in model
        /// </summary>
        /// <returns>list of load center data objects</returns>
        public static List<LoadCenterDataObject> LoadLoadCenterDataFromModel()
        {
            // One entry is added per instance whose processing does not throw, so the result can
            // be shorter than the instance list.
            List<LoadCenterDataObject> loadCenterDatas = new List<LoadCenterDataObject>();

            // The class name is passed in lower case because GetPoleInstances lower-cases each
            // class name before comparing.
            List<IDgnECInstance> loadCernterInstances = GetPoleInstances("pcgitloadcenter");

            // Starts at 1 and is incremented after the message, so the message shows the 1-based
            // position, for example "1 of 5" for the first of five.
            int count = 1;
            foreach (IDgnECInstance ecInstance in loadCernterInstances)
            {
                try
                {
                    // Sent for every instance so the user sees progress during long loads.
                    MessageCenter.Instance.ShowMessage(MessageType.Information, "Processing Load Center: " + count + " of " + loadCernterInstances.Count, "Processing Load Centers", MessageAlert.None);
                    count++;

                    LoadCenterDataObject loadCenterData = new LoadCenterDataObject();

                    // The id is stored so PushLoadCenterDataToModel can find the same element
                    // again later.
                    loadCenterData.elementId = (long)ecInstance.Element.ElementId;
                    ModelReference model = Utilities.ComApp.ActiveModelReference;
                    // The element is reopened through the COM model by the same id because the
                    // property handler is created from a COM element, not from the EC instance.
                    Element element = model.GetElementByID((long)ecInstance.Element.ElementId);
                    PropertyHandler poleHandler = Utilities.ComApp.CreatePropertyHandler(element);

                    // SelectByAccessString returns false when the element has no such property,
                    // and then the field keeps its default. The string cast throws if the stored
                    // value is not a string, and the outer catch then drops this load center from
                    // the result.
                    if (poleHandler.SelectByAccessString("Number"))
                    {
                        loadCenterData.loadCenterNumber = (string)poleHandler.GetValue();
                    }

                    if (poleHandler.SelectByAccessString("PayItemNumber"))
                    {
                        loadCenterData.payItemNumber = (string)poleHandler.GetValue();
                    }

                    // The alignment name read here later decides whether station and offset are
                    // computed.
                    if (poleHandler.SelectByAccessString("Alignment"))
                    {
                        loadCenterData.alignment = (string)poleHandler.GetValue();
                    }

                    // This is an exact type comparison, so only cell header elements get
                    // coordinates, station and offset. Other elements are still added with just
                    // their properties.
                    if (ecInstance.Element.GetType() == typeof(Bentley.DgnPlatformNET.Elements.CellHeaderElement))
                    {
                        // The same element is viewed both as a COM cell for its origin and as a
                        // DgnPlatform cell header for its snap origin.
                        CellElement cellElementRef = (CellElement)element;

                        DgnModel dgnModel = Session.Instance.GetActiveDgnModel();
                        // The id goes through int.Parse, so an id too large for an int throws an
                        // OverflowException, and the outer catch then skips this load center.
                        CellHeaderElement cellHeaderElement = (CellHeaderElement)dgnModel.FindElementById((ElementId)(long)int.Parse(element.ID.ToString()));

                        // Easting and northing are the raw origin X and Y of the cell, with no
                        // unit conversion.
                        loadCenterData.easting = cellElementRef.Origin.X;
                        loadCenterData.northing = cellElementRef.Origin.Y;

                        var gcs = Utilities.ComApp.ActiveModelReference.GetGCS(true);
                        // Latitude and longitude are filled only when a coordinate system exists
                        // and has a name. Otherwise they keep their defaults.
                        if (gcs != null && !string.IsNullOrEmpty(gcs.Name))
                        {
                            var latLong = gcs.LatLongFromMasterUnits(cellElementRef.Origin);
                            loadCenterData.latitude = latLong.Latitude;
                            loadCenterData.longitude = latLong.Longitude;
                        }

                        // Any failure in the alignment lookup or station calculation is swallowed
                        // here, so the load center is still added, just without station and
                        // offset.
                        try
                        {
                            // Station and offset are computed only when the element names an
                            // alignment.
                            if (!string.IsNullOrEmpty(loadCenterData.alignment))
                            {
                                var activeDgnFile = Session.Instance.GetActiveDgnFile();
                                ConsensusConnectionEdit conn = ConsensusConnectionEdit.GetActive();

                                // A geometric model is created through the active connection only
                                // when the file can be written, a connection exists and it has no
                                // geometric models yet. With models present or a read-only file,
                                // this step is skipped.
                                if (!activeDgnFile.IsReadOnly && conn != null && conn.GetAllGeometricModels() != null && conn.GetAllGeometricModels().Count() <= 0)
                                {
                                    var geomodel = conn.GetOrCreateGeometricModel();
                                }

                                // This scales by units per master unit, while LoadCellData below
                                // takes the snap origin again and scales it by units per meter.
                                double unitsPerFoot = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;

                                DPoint3d point = new DPoint3d(0, 0, 0);
                                // The snap origin is read in model units and then scaled, and Z is
                                // set to 0 so the projection works in plan.
                                cellHeaderElement.GetSnapOrigin(out point);
                                point.X /= unitsPerFoot;
                                point.Y /= unitsPerFoot;
                                point.Z = 0;

                                // The alignment is found by the name stored on the element. If the
                                // lookup fails or throws, the surrounding empty catch leaves
                                // station and offset unset.
                                var alignment = PELTELIN.CADD.Bentley.Connect.Alignments.GetAlignmentByName(loadCenterData.alignment);
                                var linearPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(point);

                                // These defaults are always replaced, because LoadCellData assigns
                                // both out parameters on every path.
                                string station = "00+00";
                                string offset = "00";

                                // LoadCellData projects the cell's snap origin onto the alignment
                                // itself and returns formatted station and offset strings.
                                LoadCellData(alignment, cellHeaderElement, Session.Instance.GetActiveDgnModelRef().GetModelInfo().UorPerMeter, out station, out offset);

                                loadCenterData.station = station;
                                loadCenterData.offset = offset;
                            }

                        }
                        catch
                        {

                        }
                    }

                    loadCenterDatas.Add(loadCenterData);

                }
                catch (Exception ex)
                {
                    // Shows the error for this one instance and continues with the next.
                    System.Windows.Forms.MessageBox.Show(ex.Message);
                }
            }

            return loadCenterDatas;
        }

        /// <summary>
        /// Gets list of PoleLightCenters in Active Model
        /// </summary>
        /// <returns>list of light pole data objects</returns>
        public static List<LightPoleDataObject> LoadLightPoleDataFromModel()
        {
            List<LightPoleDataObject> lightPoleDatas = new List<LightPoleDataObject>();
            // The class name is lower case to match the lower-cased comparison in
            // GetPoleInstances.
            List<IDgnECInstance> lightPoleInstances = GetPoleInstances("pcgitlightpoles");

            // Computed once for all poles, since every pole is in the same active model.
            double unitsPerFoot = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
            int count = 1;
            // Follows the same steps as LoadLoadCenterDataFromModel but reads the larger light
            // pole property set. It does not create a geometric model before looking up
            // alignments.
            foreach (IDgnECInstance ecInstance in lightPoleInstances)
            {
                try
                {
                    // Counter shown before the increment, so the first pole reads "1 of N".
                    MessageCenter.Instance.ShowMessage(MessageType.Information, "Processing Light Pole: " + count + " of " + lightPoleInstances.Count, "Processing Light Poles", MessageAlert.None);
                    count++;
                    LightPoleDataObject lightPoleData = new LightPoleDataObject();

                    ModelReference model = Utilities.ComApp.ActiveModelReference;
                    Element element = model.GetElementByID((long)ecInstance.Element.ElementId);
                    PropertyHandler poleHandler = Utilities.ComApp.CreatePropertyHandler(element);

                    // The element id is the key PushPoleDataToModel uses to write this pole back.
                    lightPoleData.elementId = (long)ecInstance.Element.ElementId;

                    // Each block copies one property only when the element has it. A value that is
                    // not a string throws in the cast and drops the whole pole from the result.
                    if (poleHandler.SelectByAccessString("Number"))
                    {
                        lightPoleData.poleNumber = (string)poleHandler.GetValue();
                    }

                    if (poleHandler.SelectByAccessString("CircuitNo"))
                    {
                        lightPoleData.circuitNumber = (string)poleHandler.GetValue();
                    }

                    if (poleHandler.SelectByAccessString("LoadCenterNo"))
                    {
                        lightPoleData.loadCenterNumber = (string)poleHandler.GetValue();
                    }

                    if (poleHandler.SelectByAccessString("LuminVolts"))
                    {
                        lightPoleData.luminaireVoltage = (string)poleHandler.GetValue();
                    }

                    if (poleHandler.SelectByAccessString("LuminWatts"))
                    {
                        lightPoleData.luminaireWattage = (string)poleHandler.GetValue();
                    }

                    if (poleHandler.SelectByAccessString("LuminTilt"))
                    {
                        lightPoleData.luminaireTilt = (string)poleHandler.GetValue();
                    }

                    if (poleHandler.SelectByAccessString("LuminAngle"))
                    {
                        lightPoleData.luminaireAngle = (string)poleHandler.GetValue();
                    }

                    if (poleHandler.SelectByAccessString("LuminMountingHeight"))
                    {
                        lightPoleData.luminaireMountingHeight = (string)poleHandler.GetValue();
                    }

                    if (poleHandler.SelectByAccessString("LuminCCT"))
                    {
                        lightPoleData.luminaireCCT = (string)poleHandler.GetValue();
                    }

                    if (poleHandler.SelectByAccessString("LuminIES"))
                    {
                        lightPoleData.luminaireIESDistributionType = (string)poleHandler.GetValue();
                    }

                    if (poleHandler.SelectByAccessString("LuminLumens"))
                    {
                        lightPoleData.luminaireLumens = (string)poleHandler.GetValue();
                    }

                    if (poleHandler.SelectByAccessString("LuminMakeModel"))
                    {
                        lightPoleData.luminaireMakeModel = (string)poleHandler.GetValue();
                    }

                    if (poleHandler.SelectByAccessString("LuminType"))
                    {
                        lightPoleData.luminaireType = (string)poleHandler.GetValue();
                    }

                    if (poleHandler.SelectByAccessString("NoOfLuminaires"))
                    {
                        lightPoleData.numberOfLuminaires = (string)poleHandler.GetValue();
                    }

                    if (poleHandler.SelectByAccessString("ArmLength"))
                    {
                        lightPoleData.armLength = (string)poleHandler.GetValue();
                    }

                    if (poleHandler.SelectByAccessString("ArmRise"))
                    {
                        lightPoleData.armRise = (string)poleHandler.GetValue();
                    }

                    if (poleHandler.SelectByAccessString("FoundationType"))
                    {
                        lightPoleData.foundationType = (string)poleHandler.GetValue();
                    }

                    if (poleHandler.SelectByAccessString("Type"))
                    {
                        lightPoleData.poleType = (string)poleHandler.GetValue();
                    }

                    if (poleHandler.SelectByAccessString("MaintainingAgency"))
                    {
                        lightPoleData.maintainingAgency = (string)poleHandler.GetValue();
                    }

                    if (poleHandler.SelectByAccessString("Owner"))
                    {
                        lightPoleData.poleOwner = (string)poleHandler.GetValue();
                    }

                    // A non-empty alignment here is what enables station and offset below.
                    if (poleHandler.SelectByAccessString("Alignment"))
                    {
                        lightPoleData.alignment = (string)poleHandler.GetValue();
                    }

                    if (poleHandler.SelectByAccessString("PayItemNumber"))
                    {
                        lightPoleData.payItemNumber = (string)poleHandler.GetValue();
                    }

                    // Only exact cell header elements get coordinates, station and offset. Other
                    // poles keep the default values for those fields.
                    if (ecInstance.Element.GetType() == typeof(Bentley.DgnPlatformNET.Elements.CellHeaderElement))
                    {
                        CellElement cellElementRef = (CellElement)element;

                        DgnModel dgnModel = Session.Instance.GetActiveDgnModel();
                        // As in the load center path, an id that does not fit an int makes
                        // int.Parse throw, and the outer catch then skips this pole.
                        CellHeaderElement cellHeaderElement = (CellHeaderElement)dgnModel.FindElementById((ElementId)(long)int.Parse(element.ID.ToString()));

                        lightPoleData.easting = cellElementRef.Origin.X;
                        lightPoleData.northing = cellElementRef.Origin.Y;

                        var gcs = Utilities.ComApp.ActiveModelReference.GetGCS(true);
                        // Geographic coordinates are set only when a named coordinate system is
                        // present.
                        if (gcs != null && !string.IsNullOrEmpty(gcs.Name))
                        {
                            var latLong = gcs.LatLongFromMasterUnits(cellElementRef.Origin);
                            lightPoleData.latitude = latLong.Latitude;
                            lightPoleData.longitude = latLong.Longitude;
                        }

                        // Station errors are swallowed, so the pole is still returned without
                        // station and offset.
                        try
                        {
                            if (!string.IsNullOrEmpty(lightPoleData.alignment))
                            {
                                DPoint3d point = new DPoint3d(0, 0, 0);
                                cellHeaderElement.GetSnapOrigin(out point);
                                point.X /= unitsPerFoot;
                                point.Y /= unitsPerFoot;
                                point.Z = 0;

                                var alignment = PELTELIN.CADD.Bentley.Connect.Alignments.GetAlignmentByName(lightPoleData.alignment);
                                var linearPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(point);

                                // A placeholder that LoadCellData always overwrites through its
                                // out parameter.
                                string station = "00+00.00";
                                string offset = "00";

                                // Station and offset are derived from the cell snap origin scaled
                                // by units per meter inside LoadCellData.
                                LoadCellData(alignment, cellHeaderElement, Session.Instance.GetActiveDgnModelRef().GetModelInfo().UorPerMeter, out station, out offset);

                                lightPoleData.station = station;
                                lightPoleData.offset = offset;
                            }

                        }
                        catch
                        {

                        }
                    }

                    lightPoleDatas.Add(lightPoleData);

                }
                catch (Exception ex)
                {
                    // An error on one pole is shown and the loop moves on, so one bad pole does
                    // not stop the load.
                    System.Windows.Forms.MessageBox.Show(ex.Message);
                }
            }

            return lightPoleDatas;
        }

        /// <summary>
        /// Pushes light pole data to model
        /// </summary>
        /// <param name="lightPoleDatas">list of light pole data objects</param>
        public static void PushPoleDataToModel(List<LightPoleDataObject> lightPoleDatas)
        {
            // An empty list writes nothing and shows no summary.
            if (lightPoleDatas.Count > 0)
            {
                int count = 0;
                int failed = 0;
                // Each object is written back to the element with the same elementId in the active
                // model.
                foreach (LightPoleDataObject lightPoleData in lightPoleDatas)
                {
                    count++;
                    // The counter is incremented before the message, so it shows 1-based progress.
                    MessageCenter.Instance.ShowMessage(MessageType.Information, "Processing Light Pole: " + count + " of  " + lightPoleDatas.Count, "Loading Pole Data", MessageAlert.None);

                    try
                    {
                        ModelReference model = Utilities.ComApp.ActiveModelReference;
                        // The element is looked up by the id captured at load time. If that
                        // element no longer exists, the lookup fails, the error is shown, and it
                        // counts as a failure.
                        Element element = model.GetElementByID(lightPoleData.elementId);
                        PropertyHandler poleHandler = Utilities.ComApp.CreatePropertyHandler(element);

                        // A property is written only when the element defines it. Alignment and
                        // PayItemNumber are not written by this method.
                        if (poleHandler.SelectByAccessString("Number"))
                        {
                            // The value is boxed into an object local because SetValue takes its
                            // argument by reference.
                            object val = lightPoleData.poleNumber;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("CircuitNo"))
                        {
                            object val = lightPoleData.circuitNumber;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("LoadCenterNo"))
                        {
                            object val = lightPoleData.loadCenterNumber;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("LuminVolts"))
                        {
                            object val = lightPoleData.luminaireVoltage;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("LuminWatts"))
                        {
                            object val = lightPoleData.luminaireWattage;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("LuminAngle"))
                        {
                            object val = lightPoleData.luminaireAngle;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("LuminTilt"))
                        {
                            object val = lightPoleData.luminaireTilt;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("LuminMountingHeight"))
                        {
                            object val = lightPoleData.luminaireMountingHeight;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("LuminCCT"))
                        {
                            object val = lightPoleData.luminaireCCT;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("LuminIES"))
                        {
                            object val = lightPoleData.luminaireIESDistributionType;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("LuminLumens"))
                        {
                            object val = lightPoleData.luminaireLumens;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("LuminMakeModel"))
                        {
                            object val = lightPoleData.luminaireMakeModel;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("LuminType"))
                        {
                            object val = lightPoleData.luminaireType;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("NoOfLuminaires"))
                        {
                            object val = lightPoleData.numberOfLuminaires;
                            poleHandler.SetValue(ref val);
                        }


                        if (poleHandler.SelectByAccessString("ArmLength"))
                        {
                            object val = lightPoleData.armLength;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("ArmRise"))
                        {
                            object val = lightPoleData.armRise;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("FoundationType"))
                        {
                            object val = lightPoleData.foundationType;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("Type"))
                        {
                            object val = lightPoleData.poleType;
                            poleHandler.SetValue(ref val);
                        }


                        if (poleHandler.SelectByAccessString("MaintainingAgency"))
                        {
                            object val = lightPoleData.maintainingAgency;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("Owner"))
                        {
                            object val = lightPoleData.poleOwner;
                            poleHandler.SetValue(ref val);
                        }

                        // Station and offset are written as the formatted strings built by
                        // LoadCellData, for example "1.13 RT".
                        if (poleHandler.SelectByAccessString("Station"))
                        {
                            object val = lightPoleData.station;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("Offset"))
                        {
                            object val = lightPoleData.offset;
                            poleHandler.SetValue(ref val);
                        }

                        // Latitude and longitude are written from the data object, and keep
                        // whatever the loader or the user left there.
                        if (poleHandler.SelectByAccessString("Latitude"))
                        {
                            object val = lightPoleData.latitude;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("Longitude"))
                        {
                            object val = lightPoleData.longitude;
                            poleHandler.SetValue(ref val);
                        }
                    }
                    catch (Exception ex)
                    {
                        // Failures are counted so the summary can subtract them. Writes made
                        // before the exception on the same element are not undone here.
                        failed++;
                        System.Windows.Forms.MessageBox.Show(ex.Message);
                    }
                }

                // count less failed is the number of elements whose write did not fail.
                MessageCenter.Instance.ShowMessage(MessageType.Information, "Light Poles Processed: " + (count - failed), "Loading Pole Data", MessageAlert.None);
            }
        }

        /// <summary>
        /// Pushes load center data back to model
        /// </summary>
        /// <param name="loadCenterDatas">list of load center data objects</param>
        public static void PushLoadCenterDataToModel(List<LoadCenterDataObject> loadCenterDatas)
        {
            // An empty list writes nothing and shows no summary.
            if (loadCenterDatas.Count > 0)
            {
                int count = 0;
                // Only number, alignment, pay item, station, offset, latitude and longitude are
                // written back for load centers.
                foreach (LoadCenterDataObject loadCenterData in loadCenterDatas)
                {
                    count++;
                    MessageCenter.Instance.ShowMessage(MessageType.Information, "Processing Light Pole: " + count + " of  " + loadCenterDatas.Count, "Loading Pole Data", MessageAlert.None);

                    try
                    {
                        ModelReference model = Utilities.ComApp.ActiveModelReference;
                        // Relies on the elementId saved by LoadLoadCenterDataFromModel.
                        Element element = model.GetElementByID(loadCenterData.elementId);
                        PropertyHandler poleHandler = Utilities.ComApp.CreatePropertyHandler(element);

                        if (poleHandler.SelectByAccessString("Number"))
                        {
                            object val = loadCenterData.loadCenterNumber;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("Alignment"))
                        {
                            object val = loadCenterData.alignment;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("PayItemNumber"))
                        {
                            object val = loadCenterData.payItemNumber;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("Station"))
                        {
                            object val = loadCenterData.station;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("Offset"))
                        {
                            object val = loadCenterData.offset;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("Latitude"))
                        {
                            object val = loadCenterData.latitude;
                            poleHandler.SetValue(ref val);
                        }

                        if (poleHandler.SelectByAccessString("Longitude"))
                        {
                            object val = loadCenterData.longitude;
                            poleHandler.SetValue(ref val);
                        }
                    }
                    catch (Exception ex)
                    {
                        // The error is shown and the loop continues with the next load center.
                        // Nothing is counted as failed here.
                        System.Windows.Forms.MessageBox.Show(ex.Message);
                    }
                }

                // The count includes load centers whose write threw, because failures are not
                // subtracted here.
                MessageCenter.Instance.ShowMessage(MessageType.Information, "Light Poles Processed: " + count, "Loading Pole Data", MessageAlert.None);
            }
        }

        /// <summary>
        /// Gets ECInstances from active model for specified class
        /// </summary>
        /// <param name="className">name of ECClass</param>
        /// <returns>list of IDgnECInstances</returns>
        private static List<IDgnECInstance> GetPoleInstances(string className)
        {
            // Every custom item type schema known for the model is searched, not only one fixed
            // schema.
            List<string> schemasNames = PELTELIN.CADD.Bentley.Connect.ItemTypes.GetCustomSchemasNamesForModel();

            List<IDgnECInstance> poleInstances = new List<IDgnECInstance>();
            foreach (string schemaName in schemasNames)
            {
                IECSchema schema = PELTELIN.CADD.Bentley.Connect.ItemTypes.GetItemTypeSchema(schemaName);

                // Checks whether the schema defines the requested class before fetching its
                // instances.
                foreach (IECClass ecClass in schema.GetClasses())
                {
                    // The comparison lower-cases only the class name, so className must already be
                    // lower case to match.
                    if (ecClass.Name.ToLower() == className)
                    {
                        // All instances of the schema are fetched and then filtered by class
                        // below.
                        List<IDgnECInstance> instances = PELTELIN.CADD.Bentley.Connect.ItemTypes.GetItemTypeInstances(schemaName, false);
                        if (instances.Count > 0)
                        {
                            foreach (IDgnECInstance dgnEcInstance in instances)
                            {
                                // The class filter is needed because the schema's instances can
                                // belong to other classes.
                                if (dgnEcInstance.ClassDefinition.Name.ToLower() == className)
                                {
                                    // Only instances whose model name matches the active model
                                    // name, ignoring case, are kept. Instances in other models are
                                    // left out.
                                    if (dgnEcInstance.Element.DgnModel.ModelName.ToLower() == Utilities.ComApp.ActiveModelReference.Name.ToLower())
                                    {
                                        poleInstances.Add(dgnEcInstance);
                                    }
                                }                                                               
                            }
                        }
                    }
                }
            }

            // An empty list is returned when no schema defines the class or no instances are in
            // the active model.
            return poleInstances;
        }
        /// <summary>
        /// Computes the numeric station distance and the signed offset for a projected point,
        /// scaling each by 3.280839895. A null alignment gives 0 for both. Example: DistanceAlong
        /// 10, DistanceOnExtension 2, not on an extension, Offset -1 gives station about 39.37 and
        /// offset about -3.28.
        /// </summary>
        private static void GetStationOffsetValue(Bentley.RalmeNo.GeometryModel.SDK.Alignment alignment, Bentley.RalmeNo.LinearGeometry.LinearPoint linearPoint, out double station, out double offset)
        {
            if (alignment != null)
            {
                string stationFt = GeometryHelper.GetStation(alignment, linearPoint);

                // The extension distance is added to the along distance. With IsOnExtension set,
                // it is added again below. Example: 10 and 2 give 12 × 3.280839895 ≈ 39.37, plus 2
                // × 3.280839895 ≈ 6.56, for about 45.93.
                var distance = linearPoint.DistanceAlong + linearPoint.DistanceOnExtension;
                double distFt = distance * (3.280839895);
                if (linearPoint.IsOnExtension)
                {
                    distFt += linearPoint.DistanceOnExtension * (3.280839895);
                }

                double offsetFt = 0.0;
                // A non-zero extension offset takes priority. Otherwise the normal perpendicular
                // offset is used, and its sign is kept.
                if (linearPoint.OffsetOnExtension != 0.0)
                {
                    offsetFt = linearPoint.OffsetOnExtension * (3.280839895);
                }
                else
                {
                    offsetFt = linearPoint.Offset * (3.280839895);
                }

                // Both out parameters must be set on every path. This branch sets them from the
                // scaled values.
                station = distFt;
                offset = offsetFt;
            }
            else
            {
                // Without an alignment, both values are zero.
                station = 0.0;
                offset = 0.0;
            }
        }
        /// <summary>
        /// Projects a cell's snap origin onto an alignment and returns the station text and an
        /// offset text such as "3.46 LT" or "1.13 RT". With a null alignment it returns "00+00.00"
        /// and "00". Callers wrap it in a try because the alignment geometry calls can throw.
        /// </summary>
        private static void LoadCellData(Bentley.RalmeNo.GeometryModel.SDK.Alignment alignment, CellHeaderElement cellHeaderElement, double unitsPerMeter, out string station, out string offset)
        {
            // Used only for the initial offset value, which is replaced by GetStationOffsetValue
            // before it is used.
            double meterToFeet = 3.2808333333333337;
            if (alignment != null)
            {
                DPoint3d point = new DPoint3d(0, 0, 0);
                // The snap origin is in model units and is divided by units per meter before
                // projection. For example, with 1000 units per meter, an X of 5000 becomes 5.
                cellHeaderElement.GetSnapOrigin(out point);
                point.X /= unitsPerMeter;
                point.Y /= unitsPerMeter;
                // Z is zeroed so the point is projected in plan only.
                point.Z = 0;

                // The perpendicular projection yields the along distance, extension distance and
                // offset that the station and offset are built from.
                var linearPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(point);

                var stationVal = linearPoint.DistanceAlong;
                var offsetVal = linearPoint.Offset * meterToFeet;
                // Overwrites both initial values. Only offsetVal is used afterwards, and it is the
                // offset scaled by 3.280839895.
                GetStationOffsetValue(alignment, linearPoint, out stationVal, out offsetVal);
                // The station text is built by the helper from the along distance plus the
                // extension distance, not from stationVal.
                station = GeometryHelper.GetStationFromDistanceAlong(alignment, linearPoint.DistanceAlong + linearPoint.DistanceOnExtension);

                // A negative offset is taken as left and a non-negative one as right, so zero
                // becomes "0 RT".
                if (offsetVal < 0)
                {
                    // The offset is made positive, rounded to two decimals with midpoints away
                    // from zero, and tagged LT. For example, -1.125 becomes "1.13 LT".
                    offset = (Math.Round((offsetVal * -1), 2, MidpointRounding.AwayFromZero).ToString() + " LT");
                }
                else
                { offset = (Math.Round((offsetVal), 2, MidpointRounding.AwayFromZero).ToString() + " RT"); }
            }
            else
            {
                // These are the same placeholders the callers start with.
                station = "00+00.00";
                offset = "00";
            }
        }
    }
}
