// Stand-in for more of the host's EC schema (Bentley.ECObjects.Schema.ECSchema/IECSchema), for 019's presentation
// schemas: a class made and added by name (with a base class, struct or not), and a class taken out again.
namespace Bentley.ECObjects.Schema
{
    public partial class ECSchema
    {
        public virtual void RemoveClass(IECClass ecClass)
        {
            if (classes.Remove(ecClass))
            {
                ECClass own = ecClass as ECClass;
                if (own != null && own.Schema == this)
                    own.Schema = null;
            }
        }
    }

    public static class ECSchemaClassMembers
    {
        extension(IECSchema schema)
        {
            public IECClass AddClass(string name, IECClass baseClass, bool isStruct)
            {
                ECClass ecClass = new ECClass(name, baseClass, isStruct);
                schema.AddClass(ecClass);
                return ecClass;
            }

            public void RemoveClass(IECClass ecClass)
            {
                (schema as ECSchema)?.RemoveClass(ecClass);
            }
        }
    }
}
