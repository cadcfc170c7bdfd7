using System;
using Bentley.Collections;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// Holds an object reference together with a name.
    /// </summary>
    public class NamedObjectHolder : INamedObjectHolder
        {
        private object m_object;
        private string m_name;

        public object ObjectReference
            {
            get { return m_object; }
            set { m_object = value; }
            }

        public string Name
            {
            get { return m_name; }
            set { m_name = value; }
            }
        public NamedObjectHolder ()
            { 

            }
        }

    /// <summary>
    /// Typed holder of an object reference.
    /// </summary>
    /// <typeparam name="TObject">Type of the held object.</typeparam>
    public class NamedObjectHolder<TObject> : INamedObjectHolder<TObject>
        {
        INamedObjectHolder m_internalHolder;
        NamedObjectHolder ()
            {
            m_internalHolder = new NamedObjectHolder();
            }
        public TObject ObjectReference
            {
            get { return (TObject) m_internalHolder.ObjectReference; }
            set { m_internalHolder.ObjectReference = value; }
            }
        }

    }
