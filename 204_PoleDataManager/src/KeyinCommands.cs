using System.Collections.Generic;
using System.IO;
using Bentley.MstnPlatformNET;
using C3DLightPoleData;

namespace PoleDataManager
{
    /// <summary>The add-in's key-in: opens the pole manager on the active model's poles and load centers.</summary>
    internal static class KeyinCommands
    {
        /// <summary>
        /// Reads the light poles and load centers of the active model into the form's grids (the form reads both lists
        /// back from them) and shows the form, whose reports go to the active design file's folder.
        /// </summary>
        public static void PoleDataManager(string unparsed)
        {
            string folder = Path.GetDirectoryName(Session.Instance.GetActiveDgnFile().GetFileName());
            FormPoleData form = new FormPoleData(folder);
            List<LightPoleDataObject> lightPoles = PoleDataConnector.LoadLightPoleDataFromModel();
            form.dataGridViewLightPoleData.DataSource = lightPoles;
            List<LoadCenterDataObject> loadCenters = PoleDataConnector.LoadLoadCenterDataFromModel();
            form.dataGridViewLoadCenter.DataSource = loadCenters;
            form.Show();
        }
    }
}
