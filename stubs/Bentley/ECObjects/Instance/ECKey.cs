// Stand-in for the host's key of an EC instance (Bentley.ECObjects.Instance.ECKey): schema, class and instance id.
namespace Bentley.ECObjects.Instance
{
    public sealed class ECKey
    {
        public ECKey(string schemaName, string className, string instanceId)
        {
            SchemaName = schemaName;
            ClassName = className;
            InstanceId = instanceId;
        }

        public string SchemaName { get; }
        public string ClassName { get; }
        public string InstanceId { get; }

        public override bool Equals(object obj)
        {
            ECKey other = obj as ECKey;
            return other != null && other.SchemaName == SchemaName && other.ClassName == ClassName && other.InstanceId == InstanceId;
        }

        public override int GetHashCode()
        {
            return (SchemaName + ":" + ClassName + ":" + InstanceId).GetHashCode();
        }

        public override string ToString()
        {
            return SchemaName + ":" + ClassName + ":" + InstanceId;
        }
    }
}
