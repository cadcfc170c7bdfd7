// Stand-in for the host's extended parameters of a service call (Bentley.Collections.ExtendedParameters): named values a
// caller hands along.
namespace Bentley.Collections
{
    public class ExtendedParameters : IExtendedParameters
    {
        private OptimizedDictionary<object> values;

        public static ExtendedParameters Create()
        {
            return new ExtendedParameters();
        }

        public void Add(string name, object value)
        {
            OptimizedDictionary<object>.GetToAddAndSetNamedValues(ref values).Add(name, value);
        }

        public IReadAndRemoveNamedValues<object> ExtendedData
        {
            get { return OptimizedDictionary<object>.GetToReadAndRemoveNamedValues(values); }
        }

        public IAddAndSetNamedValues<object> ExtendedDataValueSetter
        {
            get { return OptimizedDictionary<object>.GetToAddAndSetNamedValues(ref values); }
        }
    }
}
