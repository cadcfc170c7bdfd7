namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>Names the active object settings (the ones new entities are featurized with).</summary>
    public class ObjectSettingsDescriptor
    {
        public ObjectSettingsDescriptor(string objectSettingsName)
        {
            ObjectSettingsName = objectSettingsName;
        }

        public string ObjectSettingsName { get; private set; }
    }
}
