// Stand-in for the host's EC class property list with or without inherited ones (IECClass.Properties(bool)): the
// stand-in's classes have no base classes, so both give the class's own properties.
using System.Collections.Generic;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects
{
    public static class ECClassProperties
    {
        public static IEnumerable<IECProperty> Properties(this IECClass ecClass, bool includeBaseProperties)
        {
            return ecClass;
        }
    }
}
