// Stand-in for the civil engine's ECClassBinder<TBinder> (namespace Bentley.RalmeNo.Objects), which no part declares: the
// base of the model's EC binders (class X : ECClassBinder<X> names its class, creates it in DoCreateClass and sets its
// delegates in SetupClass) and the generic access to any binder's class. A binder that does not derive from it publishes
// its class through a static "Class" property of its own, which Class reads. The class is built once; Initialize adds it
// to a schema. An abstract class gets an unknown-substitute class that stands for instances of unknown derived classes.
using System;
using System.Reflection;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
{
    public abstract class ECClassBinder<TBinder> where TBinder : class
    {
        private static ModelLightweightClass s_class;
        private ModelLightweightClass m_class;

        protected abstract string ClassName { get; }

        protected abstract void DoCreateClass();

        protected virtual void SetupClass(ModelLightweightClass lwClass)
        {
        }

        public static ModelLightweightClass Class
        {
            get
            {
                if (s_class == null)
                {
                    if (typeof(ECClassBinder<TBinder>).IsAssignableFrom(typeof(TBinder)))
                    {
                        var binder = (ECClassBinder<TBinder>)Activator.CreateInstance(typeof(TBinder), true);
                        binder.DoCreateClass();
                        if (binder.m_class == null)
                            throw new InvalidOperationException(typeof(TBinder).FullName + " created no class");
                        s_class = binder.m_class;
                        binder.SetupClass(s_class);
                    }
                    else
                    {
                        PropertyInfo property = typeof(TBinder).GetProperty("Class", BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic);
                        if (property == null)
                            throw new InvalidOperationException(typeof(TBinder).FullName + " publishes no static Class");
                        s_class = (ModelLightweightClass)property.GetValue(null, null);
                    }
                }
                return s_class;
            }
        }

        public static void Initialize(IECSchema schema)
        {
            ModelLightweightClass lwClass = Class;
            if (schema.GetClass(lwClass.Name) == null)
                schema.AddClass(lwClass);
        }

        protected void CreateClass<T>(ModelLightweightClass baseClass, Func<T> factoryMethod) where T : class
        {
            m_class = ModelLightweightClass.Create<T>(ClassName, baseClass, factoryMethod);
        }

        protected void CreateAbstractClass<TAbstract, TSubstitute>(ModelLightweightClass baseClass, Func<TSubstitute> substituteFactory)
            where TAbstract : class where TSubstitute : class, TAbstract
        {
            m_class = ModelLightweightClass.CreateAbstract<TAbstract>(ClassName, baseClass);
            ModelLightweightClass substitute = ModelLightweightClass.Create<TSubstitute>(ClassName + "_UnknownSubstitute", substituteFactory);
            // The object engine links a class to its substitute with an internal call.
            MethodInfo link = typeof(ModelLightweightClass).GetMethod("SetUnknownSubstituteClass", BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public);
            link.Invoke(m_class, new object[] { substitute });
        }
    }
}
