using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// Copies a set of model objects: each object of the list (unless vetoed) gets a new instance of its type from the
    /// caller's factory, its plain fields are copied (clonable values cloned), and its holders and lists are queued on
    /// the copy connector, which points them at the copies (or the context's equivalents) once every copy is made.
    /// </summary>
    public static class ObjectImplementationHelper
    {
        /// <summary>Makes the instance of the type that receives a copy.</summary>
        public delegate object CreateInstanceDelegate(IObjectTracker objectTracker, Type type);

        /// <summary>Returns true for an object that is not to be copied.</summary>
        public delegate bool VetoDeepCopyDelegate(object obj);

        public static ICollection<object> DeepCopy(IObjectTracker objectTracker, ICollection<object> objects, CopyConnector copyConnector, CreateInstanceDelegate createInstance, VetoDeepCopyDelegate vetoDelegate)
        {
            if (copyConnector == null)
                copyConnector = new CopyConnector();
            List<object> copies = new List<object>();
            foreach (object source in objects)
            {
                if (source == null || (vetoDelegate != null && vetoDelegate(source)) || copyConnector.GetCopy(source) != null)
                    continue;
                object copy = createInstance(objectTracker, source.GetType());
                CopyFields(source, copy, copyConnector);
                copyConnector.Add(source, copy);
                copies.Add(copy);
            }
            copyConnector.ConnectReferencing();
            return copies;
        }

        private static void CopyFields(object source, object target, CopyConnector copyConnector)
        {
            for (Type type = source.GetType(); type != null && type != typeof(object); type = type.BaseType)
            {
                foreach (FieldInfo fi in type.GetFields(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.DeclaredOnly))
                {
                    if (fi.IsInitOnly || fi.GetCustomAttributes(typeof(DoNotCopyAttribute), true).Length != 0)
                        continue;
                    object value = fi.GetValue(source);
                    if (value is INamedObjectHolder)
                        copyConnector.AddReferencingNamedObjectHolder(fi, target, (INamedObjectHolder)value);
                    else if (value is IObjectHolder)
                        copyConnector.AddReferencingObjectHolder(fi, target, (IObjectHolder)value);
                    else if (value is INamedList)
                        copyConnector.AddReferencingNamedList(fi, target, (INamedList)value);
                    else if (value is IListWithProperties)
                        copyConnector.AddReferencingWithPropertiesList(fi, target, (IListWithProperties)value);
                    else if (value is IList && !(value is Array))
                        copyConnector.AddReferencingList(fi, target, (IList)value);
                    else if (value is IClonableForDeepCopy)
                        fi.SetValue(target, ((IClonableForDeepCopy)value).GetCloneForDeepCopy());
                    else
                        fi.SetValue(target, value);
                    // A holder or list the new instance lacks is made like the source's, for the connector to fill.
                    if ((value is IObjectHolder || value is INamedObjectHolder || value is IList) && !(value is Array) && fi.GetValue(target) == null)
                    {
                        ConstructorInfo ctor = value.GetType().GetConstructor(Type.EmptyTypes);
                        if (ctor != null)
                            fi.SetValue(target, ctor.Invoke(null));
                    }
                }
            }
        }
    }
}
