using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Expressions;

namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// The other half of the civil expression functions (declared by no file of the part): written here from its callers.
    /// </summary>
    public partial class CivilExpressionNameSymbolsProvider
    {
        /// <summary>
        /// The element an expression is evaluated for: the element of the instance the context holds as "this"; null when
        /// the context holds none, or an instance of no element.
        /// </summary>
        private static Element GetElement(ECContext context)
        {
            InstanceSymbol thisSymbol = null == context ? null : context.Find(InstanceSymbol.ThisName, false) as InstanceSymbol;
            IDgnECInstance instance = null == thisSymbol ? null : thisSymbol.Instance as IDgnECInstance;
            return null == instance ? null : instance.Element;
        }
    }
}
