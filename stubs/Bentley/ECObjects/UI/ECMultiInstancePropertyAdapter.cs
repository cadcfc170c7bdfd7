// Stand-in for the host's property pane adapter of a property over several instances
// (Bentley.ECObjects.UI.ECMultiInstancePropertyAdapter): the text shown where the selected values differ, and the value a
// pane's type descriptor context stands for (its component when that is a value, else the first value of its descriptor).
// An adapter made over a set of instance lists gives one type descriptor a category (the property's "Category" custom
// attribute's display label, else "Miscellaneous"), each holding one descriptor a property of the first instance's class,
// covering that property's values in every instance; properties a filter hides are left out.
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.UI
{
    public class ECMultiInstancePropertyAdapter
    {
        private readonly ECInstanceListSet listSet;
        private readonly ECFilterList filters;
        private readonly string requestor;

        public ECMultiInstancePropertyAdapter(ECInstanceListSet listSet, ECFilterList filters, object menuProviders, string requestor, object stateFileName)
        {
            this.listSet = listSet;
            this.filters = filters;
            this.requestor = requestor;
        }

        /// <summary>One type descriptor a category, in the order the categories are first met.</summary>
        public IList GetTypeDescriptors()
        {
            List<CategoryTypeDescriptor> categories = new List<CategoryTypeDescriptor>();
            List<IECInstance> instances = listSet == null ? new List<IECInstance>() : listSet.SelectMany(list => list).ToList();
            if (instances.Count == 0)
                return categories;
            foreach (Schema.IECProperty property in instances[0].ClassDefinition)
            {
                if (property.GetCustomAttributes("HideProperty") != null)
                    continue;
                List<IECPropertyValue> values = instances.Select(instance => instance.GetPropertyValue(property.Name)).Where(value => value != null).ToList();
                if (values.Count == 0 || IsHidden(values[0]))
                    continue;
                IECInstance category = property.GetCustomAttributes("Category");
                string title = category == null ? "Miscellaneous" : category["DisplayLabel"].StringValue;
                CategoryTypeDescriptor descriptor = categories.FirstOrDefault(c => c.DisplayLabel == title);
                if (descriptor == null)
                    categories.Add(descriptor = new CategoryTypeDescriptor(title));
                descriptor.Properties.Add(new ECEnumerablePropertyDescriptor(property.Name, values));
            }
            return categories;
        }

        private bool IsHidden(IECPropertyValue value)
        {
            if (filters == null)
                return false;
            foreach (IECPresentationFilter filter in filters)
            {
                PresentationFilterReturnValue answer = filter.FilterProperty(requestor, null, null, null, null, value, listSet);
                if (answer == PresentationFilterReturnValue.Hide || answer == PresentationFilterReturnValue.Exclude)
                    return true;
            }
            return false;
        }

        /// <summary>The first value a pane's property descriptor covers; null for other descriptors.</summary>
        public static IECPropertyValue GetPropertyValueFromPropertyDescriptor(PropertyDescriptor descriptor)
        {
            ECEnumerablePropertyDescriptor enumerable = descriptor as ECEnumerablePropertyDescriptor;
            return enumerable == null ? null : enumerable.FirstOrDefault();
        }

        /// <summary>The properties of one category of the adapted instances.</summary>
        private class CategoryTypeDescriptor : CustomTypeDescriptor, IECNamed
        {
            public CategoryTypeDescriptor(string title)
            {
                DisplayLabel = title;
            }

            public readonly List<PropertyDescriptor> Properties = new List<PropertyDescriptor>();

            public string Name
            {
                get { return DisplayLabel; }
            }

            public string DisplayLabel { get; }

            public override PropertyDescriptorCollection GetProperties()
            {
                return new PropertyDescriptorCollection(Properties.ToArray());
            }

            public override PropertyDescriptorCollection GetProperties(System.Attribute[] attributes)
            {
                return GetProperties();
            }

            public override string GetClassName()
            {
                return DisplayLabel;
            }
        }

        public static string VariesString
        {
            get { return "*Varies*"; }
        }

        /// <summary>The value the context stands for; null when it names none.</summary>
        public static IECPropertyValue GetPropertyValueFromContext(ITypeDescriptorContext context)
        {
            IECPropertyValue value = context.Instance as IECPropertyValue;
            if (value != null)
                return value;
            ECEnumerablePropertyDescriptor descriptor = context.PropertyDescriptor as ECEnumerablePropertyDescriptor;
            return descriptor == null ? null : descriptor.FirstOrDefault();
        }
    }
}
