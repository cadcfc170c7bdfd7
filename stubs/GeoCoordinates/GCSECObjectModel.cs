// Stand-in for the host's EC model of coordinate systems (Bentley.GeoCoordinatesNET.GCSECObjectModel): the class of a
// favorites organization file (a Root group struct: Name, Description, Members of KeyName, nested Groups) and the
// properties of a coordinate system as an EC instance.
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.GeoCoordinatesNET
{
    public class GCSECObjectModel
    {
        private readonly ECClass organizationClass;
        private readonly ECClass coordinateSystemClass;

        public GCSECObjectModel(bool editable, bool showAll, bool includeVertical)
        {
            ECSchema schema = new ECSchema("GCSOrganization", 1, 0, "gcsorg");
            ECClass member = new ECClass("Member");
            member.Add(new ECProperty("KeyName", Bentley.ECObjects.ECObjects.StringType));
            ECClass group = new ECClass("Group");
            group.Add(new ECProperty("Name", Bentley.ECObjects.ECObjects.StringType));
            group.Add(new ECProperty("Description", Bentley.ECObjects.ECObjects.StringType));
            group.Add(new ECArrayProperty("Members", member));
            group.Add(new ECArrayProperty("Groups", group));
            organizationClass = new ECClass("Organization");
            organizationClass.Add(new ECProperty("Root", group));
            schema.AddClass(member);
            schema.AddClass(group);
            schema.AddClass(organizationClass);

            coordinateSystemClass = new ECClass("CoordinateSystem");
            foreach (string name in new[] { "Name", "Description", "Projection", "Datum", "Ellipsoid", "Units", "Group" })
                coordinateSystemClass.Add(new ECProperty(name, Bentley.ECObjects.ECObjects.StringType));
            coordinateSystemClass.Add(new ECProperty("EPSG", Bentley.ECObjects.ECObjects.IntegerType));
            schema.AddClass(coordinateSystemClass);
        }

        public IECClass OrganizationClass
        {
            get { return organizationClass; }
        }

        public IECInstance GetCoordinateSystemProperties(BaseGCS gcs)
        {
            IECInstance instance = coordinateSystemClass.CreateInstance();
            instance["Name"].StringValue = gcs.Name;
            instance["Description"].StringValue = gcs.Description;
            instance["Projection"].StringValue = gcs.Projection;
            instance["Datum"].StringValue = gcs.DatumName;
            instance["Ellipsoid"].StringValue = gcs.EllipsoidName;
            instance["Units"].StringValue = gcs.Units;
            instance["Group"].StringValue = gcs.Group;
            instance["EPSG"].IntValue = gcs.GetEPSGCode(true);
            return instance;
        }
    }
}
