// Stand-in for the host's binary EC instance writer (Bentley.ECObjects.Instance.ECInstanceBinaryWriter): the stand-in's
// own layout (class name, then each set property as name, type and value).
using System.IO;
using System.Text;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public class ECInstanceBinaryWriter
    {
        public void SerializeInstance(Stream stream, IECInstance instance)
        {
            BinaryWriter writer = new BinaryWriter(stream, Encoding.UTF8);
            writer.Write(instance.ClassDefinition.Name);
            foreach (IECProperty property in instance.ClassDefinition)
            {
                IECPropertyValue value = instance.GetPropertyValue(property.Name);
                if (value == null || value.IsNull)
                    continue;
                writer.Write(property.Name);
                object native = value.NativeValue;
                if (native is double)
                {
                    writer.Write('d');
                    writer.Write((double)native);
                }
                else if (native is int)
                {
                    writer.Write('i');
                    writer.Write((int)native);
                }
                else if (native is bool)
                {
                    writer.Write('b');
                    writer.Write((bool)native);
                }
                else
                {
                    writer.Write('s');
                    writer.Write(native.ToString());
                }
            }
            writer.Write(string.Empty);
            writer.Flush();
        }
    }
}
