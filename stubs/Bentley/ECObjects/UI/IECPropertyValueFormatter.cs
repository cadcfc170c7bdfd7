// Stand-in for the host's formatter of property values for expressions (Bentley.ECObjects.UI.IECPropertyValueFormatter and
// the design-file kind IDGNECPropertyValueFormatter), for 019's element property symbols: a property's value in the
// type expressions use.
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.UI
{
    public interface IECPropertyValueFormatter
    {
        object ConvertToExpressionType(IECPropertyValue value);
    }

    public interface IDGNECPropertyValueFormatter : IECPropertyValueFormatter
    {
    }
}
