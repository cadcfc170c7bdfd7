// Stand-in for the host's binary EC instance reader (Bentley.ECObjects.Instance.ECInstanceBinaryReader): reads what
// ECInstanceBinaryWriter wrote into a new instance of the schema's class of that name.
using System.IO;
using System.Text;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public class ECInstanceBinaryReader
    {
        public IECInstance DeserializeInstance(Stream stream, IECSchema schema)
        {
            BinaryReader reader = new BinaryReader(stream, Encoding.UTF8);
            string className = reader.ReadString();
            IECClass ecClass = schema[className];
            if (ecClass == null)
                throw new InvalidDataException("Schema " + schema.Name + " has no class " + className);
            IECInstance instance = ecClass.CreateInstance();
            for (string name = reader.ReadString(); name.Length > 0; name = reader.ReadString())
            {
                char kind = reader.ReadChar();
                object value;
                switch (kind)
                {
                    case 'd': value = reader.ReadDouble(); break;
                    case 'i': value = reader.ReadInt32(); break;
                    case 'b': value = reader.ReadBoolean(); break;
                    default: value = reader.ReadString(); break;
                }
                IECPropertyValue propertyValue = instance.GetPropertyValue(name);
                if (propertyValue != null)
                    propertyValue.NativeValue = value;
            }
            return instance;
        }
    }
}
