using System.Globalization;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Instance;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;

namespace BrareLor
{
    partial class PlaceDrainageOutfall
    {
        /// <summary>
        /// Attaches the drainage outfall item type to the placed cell and fills it: the form's outfall data, the chosen
        /// alignment's station and offset at the cell's origin, and the origin's latitude and longitude in the model's
        /// coordinate system (0 when it has none). The properties carry the names the report reads back.
        /// </summary>
        private static void AppendDrainageOutfallItemtype(ItemType itemType, Bentley.Interop.MicroStationDGN.CellElement cellElement, DrainagePointApplicationData appData)
        {
            DgnModel model = Session.Instance.GetActiveDgnModel();
            double uom = model.GetModelInfo().UorPerMaster;
            DrainageOutfallObject drainagePoint = CreateDrainagePoint(new DPoint3d(cellElement.Origin.X * uom, cellElement.Origin.Y * uom, cellElement.Origin.Z * uom));
            var (latitude, longitude, gcs) = ConvertPointToLatLong(cellElement);
            drainagePoint.Latitude = latitude.ToString(CultureInfo.InvariantCulture);
            drainagePoint.Longitude = longitude.ToString(CultureInfo.InvariantCulture);

            Element element = model.FindElementById(new ElementId(cellElement.ID));
            IDgnECInstance instance = new CustomItemHost(element, false).ApplyCustomItem(itemType);
            if (instance == null)
                return;
            SetValue(instance, "Outfall_Info", drainagePoint.OutfallInfo);
            SetValue(instance, "Description", drainagePoint.Description);
            SetValue(instance, "Latitude", drainagePoint.Latitude);
            SetValue(instance, "Longitude", drainagePoint.Longitude);
            SetValue(instance, "Alignment", drainagePoint.AssociatedAlignment);
            SetValue(instance, "Station", drainagePoint.Station);
            SetValue(instance, "Offset", drainagePoint.Offset);
            SetValue(instance, "Drainage_Area", drainagePoint.DrainageArea);
            SetValue(instance, "Receiving_Water", drainagePoint.ReceivingWater);
            instance.WriteChanges();
        }

        private static void SetValue(IDgnECInstance instance, string propertyName, string value)
        {
            IECPropertyValue propertyValue = instance.GetPropertyValue(propertyName);
            if (propertyValue != null)
                propertyValue.StringValue = value ?? string.Empty;
        }
    }
}
