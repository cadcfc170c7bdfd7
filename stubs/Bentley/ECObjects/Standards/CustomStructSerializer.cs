// Stand-in for the host's standard custom attribute naming a class's struct serializer
// (Bentley.ECObjects.Standards.CustomStructSerializer): applied to a class, its values go through that serializer.
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Standards
{
    public class CustomStructSerializer
    {
        public CustomStructSerializer(string serializerName)
        {
            SerializerName = serializerName;
        }

        public string SerializerName { get; }

        public void ApplyTo(IECClass ecClass)
        {
            ECClass own = ecClass as ECClass;
            if (own != null)
                own.CustomStructSerializerName = SerializerName;
        }
    }
}
