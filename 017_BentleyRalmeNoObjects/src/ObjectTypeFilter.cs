using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// The object types an object set is asked for (IObjectSpace.GetObjectSet): the types added, in order, once each; a
    /// filter that accepts any type gathers the objects of every class as well.
    /// </summary>
    public class ObjectTypeFilter
    {
        private readonly List<Type> m_types = new List<Type>();

        /// <summary>
        /// Takes objects of every type, besides the types added.
        /// </summary>
        public bool AcceptAnyType { get; set; }

        /// <summary>
        /// Adds a type to gather the objects of; a type added again is kept once.
        /// </summary>
        public void AddType(Type type)
        {
            if (type == null)
                throw new ArgumentNullException("type");
            if (!m_types.Contains(type))
                m_types.Add(type);
        }

        /// <summary>
        /// True when the filter takes objects of the type: it accepts any type, or the type is (or derives from) one added.
        /// </summary>
        protected bool IsValidType(Type type)
        {
            if (AcceptAnyType)
                return true;
            foreach (Type accepted in m_types)
            {
                if (accepted.IsAssignableFrom(type))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// The types added, in order.
        /// </summary>
        public IEnumerable<Type> GetTypes()
        {
            return m_types.ToArray();
        }
    }
}
