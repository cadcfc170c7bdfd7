// Stand-in for the host's EC class (Bentley.ECObjects.Schema.ECClass), its second part: base and derived classes, the
// properties with those inherited, and custom attributes looked up locally or through the base classes. The stand-in
// keeps no supplemental schemas, so "primary" custom attributes are the class's own and inherited ones.
using System.Collections.Generic;
using System.Linq;
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Schema
{
    public partial class ECClass : ECCustomAttributeContainer, Bentley.Collections.IExtendable
    {
        private Bentley.Collections.OptimizedDictionary<object> extendedData;

        public Bentley.Collections.IReadAndRemoveNamedValues<object> ExtendedData
        {
            get { return Bentley.Collections.OptimizedDictionary<object>.GetToReadAndRemoveNamedValues(extendedData); }
        }

        public Bentley.Collections.IAddAndSetNamedValues<object> ExtendedDataValueSetter
        {
            get { return Bentley.Collections.OptimizedDictionary<object>.GetToAddAndSetNamedValues(ref extendedData); }
        }

        protected readonly List<IECClass> m_baseClasses = new List<IECClass>();
        private readonly List<IECClass> derivedClasses = new List<IECClass>();

        /// <summary>A class deriving from the given one.</summary>
        public ECClass(string name, IECClass baseClass)
            : this(name)
        {
            if (baseClass != null)
                AddBaseClass(baseClass);
        }

        public string Description { get; set; }

        public bool IsDisplayLabelDefined
        {
            get { return DisplayLabel != Name; }
        }

        public bool IsCustomAttribute { get; set; }

        public bool IsDomainClass { get; set; } = true;

        public bool IsStruct { get; set; }

        /// <summary>The name of the struct serializer its values go through; null when none.</summary>
        public string CustomStructSerializerName { get; set; }

        public bool RequiresCustomStructSerializer
        {
            get { return CustomStructSerializerName != null; }
        }

        public IECClass[] BaseClasses
        {
            get { return m_baseClasses.ToArray(); }
        }

        public IECClass[] DerivedClasses
        {
            get { return derivedClasses.ToArray(); }
        }

        public bool HasBaseClasses
        {
            get { return m_baseClasses.Count > 0; }
        }

        public bool HasDerivedClasses
        {
            get { return derivedClasses.Count > 0; }
        }

        public void AddBaseClass(IECClass baseClass)
        {
            if (m_baseClasses.Contains(baseClass))
                return;
            m_baseClasses.Add(baseClass);
            ECClass own = baseClass as ECClass;
            if (own != null)
                own.AddDerivedClass(this);
        }

        public bool AddDerivedClass(IECClass derivedClass)
        {
            if (derivedClasses.Contains(derivedClass))
                return false;
            derivedClasses.Add(derivedClass);
            return true;
        }

        public virtual bool Is(IECClass testClass)
        {
            if (testClass == null)
                return false;
            if (ReferenceEquals(this, testClass) || (testClass.Name == Name && testClass.Schema == Schema))
                return true;
            return m_baseClasses.Any(b => b.Is(testClass));
        }

        /// <summary>Calls the method for each base class (and theirs when recursive); true when it stopped the walk.</summary>
        public bool TraverseBaseClasses(TraverseBaseClassesDelegate traverseMethod, bool recursive, object arg)
        {
            foreach (IECClass baseClass in m_baseClasses)
            {
                if (traverseMethod(baseClass, arg))
                    return true;
                ECClass own = baseClass as ECClass;
                if (recursive && own != null && own.TraverseBaseClasses(traverseMethod, true, arg))
                    return true;
            }
            return false;
        }

        /// <summary>Calls the method for each derived class (and theirs when recursive); true when it stopped the walk.</summary>
        public bool TraverseDerivedClasses(TraverseDerivedClassesDelegate traverseMethod, bool recursive, object arg)
        {
            foreach (IECClass derivedClass in derivedClasses)
            {
                if (traverseMethod(derivedClass, arg))
                    return true;
                ECClass own = derivedClass as ECClass;
                if (recursive && own != null && own.TraverseDerivedClasses(traverseMethod, true, arg))
                    return true;
            }
            return false;
        }

        /// <summary>The class's own property of that name; null when it has none of its own.</summary>
        public IECProperty FindLocalProperty(string propertyName)
        {
            return properties.Find(p => p.Name == propertyName);
        }

        /// <summary>The properties, the base classes' first when they are included (a property of this class hides theirs).</summary>
        public IEnumerable<IECProperty> Properties(bool includeBaseClassProperties)
        {
            if (!includeBaseClassProperties)
                return properties.ToArray();
            List<IECProperty> all = new List<IECProperty>();
            foreach (IECClass baseClass in m_baseClasses)
            {
                ECClass own = baseClass as ECClass;
                IEnumerable<IECProperty> inherited = own != null ? own.Properties(true) : baseClass;
                foreach (IECProperty property in inherited)
                {
                    if (FindLocalProperty(property.Name) == null && !all.Any(p => p.Name == property.Name))
                        all.Add(property);
                }
            }
            all.AddRange(properties);
            return all;
        }

        public IEnumerator<IECProperty> GetEnumerator(bool includeBaseClassProperties)
        {
            return Properties(includeBaseClassProperties).GetEnumerator();
        }

        /// <summary>A class can stand for another where it is that class or derives from it.</summary>
        public bool CanOverride(IECType overrideType)
        {
            IECClass overrideClass = overrideType as IECClass;
            return overrideClass != null && overrideClass.Is(this);
        }

        /// <summary>A value of the property in that container (an instance's ordinary value).</summary>
        public virtual IECPropertyValue CreateValue(IECProperty property, IECValueContainer container)
        {
            return Bentley.Host.EC.HostECValues.Create(container as IECInstance, property);
        }

        public virtual IECPropertyValue CreateArrayMember(IECArrayValue owningArray, int arrayIndex)
        {
            throw new ECObjectsException.UnsupportedOperation("array members of " + Name);
        }

        public override void Dump(System.IO.TextWriter output, string linePrefix)
        {
            output.WriteLine(linePrefix + "Class " + Name);
            foreach (IECProperty property in Properties(true))
                output.WriteLine(linePrefix + "  " + property.Name + " : " + (property.Type == null ? "?" : property.Type.Name));
        }

        public bool IsContainerSupplemented()
        {
            return false;
        }

        public IList<IECInstance> GetLocalCustomAttributes()
        {
            return attributes.ToArray();
        }

        public IECInstance GetLocalCustomAttributes(string customAttributeClassName)
        {
            return attributes.Find(a => a.ClassDefinition.Name == customAttributeClassName);
        }

        public IECInstance GetLocalCustomAttributes(IECClass customAttributeClass)
        {
            return customAttributeClass == null ? null : GetLocalCustomAttributes(customAttributeClass.Name);
        }

        public IECInstance GetLocalCustomAttributes(string schemaName, string customAttributeClassName)
        {
            return attributes.Find(a => a.ClassDefinition.Name == customAttributeClassName && (a.ClassDefinition.Schema == null || a.ClassDefinition.Schema.Name == schemaName));
        }

        public IList<IECInstance> GetLocalPrimaryCustomAttributes()
        {
            return GetLocalCustomAttributes();
        }

        public IECInstance GetLocalPrimaryCustomAttributes(string customAttributeClassName)
        {
            return GetLocalCustomAttributes(customAttributeClassName);
        }

        public IECInstance GetLocalPrimaryCustomAttributes(IECClass customAttributeClass)
        {
            return GetLocalCustomAttributes(customAttributeClass);
        }

        public IECInstance GetLocalPrimaryCustomAttributes(string schemaName, string customAttributeClassName)
        {
            return GetLocalCustomAttributes(schemaName, customAttributeClassName);
        }

        /// <summary>Every custom attribute of the class and its base classes (the nearest of each class of attribute).</summary>
        public IECInstance[] GetCustomAttributes()
        {
            List<IECInstance> all = new List<IECInstance>(attributes);
            foreach (IECClass baseClass in m_baseClasses)
            {
                ECClass own = baseClass as ECClass;
                if (own == null)
                    continue;
                foreach (IECInstance inherited in own.GetCustomAttributes())
                {
                    if (!all.Any(a => a.ClassDefinition.Name == inherited.ClassDefinition.Name))
                        all.Add(inherited);
                }
            }
            return all.ToArray();
        }

        public IECInstance GetCustomAttributes(IECClass classDefinition)
        {
            return classDefinition == null ? null : FindInherited(classDefinition.Name, null);
        }

        public IECInstance GetCustomAttributes(string schemaName, string className)
        {
            return FindInherited(className, schemaName);
        }

        public IECInstance[] GetPrimaryCustomAttributes()
        {
            return GetCustomAttributes();
        }

        public IECInstance GetPrimaryCustomAttributes(IECClass classDefinition)
        {
            return GetCustomAttributes(classDefinition);
        }

        public IECInstance GetPrimaryCustomAttributes(string className)
        {
            return FindInherited(className, null);
        }

        public IECInstance GetPrimaryCustomAttributes(string schemaName, string className)
        {
            return FindInherited(className, schemaName);
        }

        public bool IsDefined(IECClass classDefinition)
        {
            return GetCustomAttributes(classDefinition) != null;
        }

        public bool IsDefined(string className)
        {
            return FindInherited(className, null) != null;
        }

        public bool IsDefined(string schemaName, string className)
        {
            return FindInherited(className, schemaName) != null;
        }

        public bool IsPrimaryDefined(IECClass classDefinition)
        {
            return IsDefined(classDefinition);
        }

        public bool IsPrimaryDefined(string className)
        {
            return IsDefined(className);
        }

        public bool IsPrimaryDefined(string schemaName, string className)
        {
            return IsDefined(schemaName, className);
        }

        private IECInstance FindInherited(string className, string schemaName)
        {
            IECInstance found = attributes.Find(a => a.ClassDefinition.Name == className
                && (schemaName == null || a.ClassDefinition.Schema == null || a.ClassDefinition.Schema.Name == schemaName));
            if (found != null)
                return found;
            foreach (IECClass baseClass in m_baseClasses)
            {
                ECClass own = baseClass as ECClass;
                found = own == null ? null : own.FindInherited(className, schemaName);
                if (found != null)
                    return found;
            }
            return null;
        }
    }
}
