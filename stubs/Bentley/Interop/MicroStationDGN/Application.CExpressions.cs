// Stand-in for members of the host's COM application object (Bentley.Interop.MicroStationDGN.Application) named by
// 046_uStnQCInspector: C expression values (the stand-in keeps those set through SetCExpressionValue, else 0) and
// element ids written as text.
using System.Collections.Generic;

namespace Bentley.Interop.MicroStationDGN
{
    public partial class Application
    {
        private static readonly Dictionary<string, object> cExpressionValues = new Dictionary<string, object>();

        /// <summary>The value of a host C expression: the last value set for it, else 0.</summary>
        public object GetCExpressionValue(string Expression, string MdlApplication = "")
        {
            object value;
            return cExpressionValues.TryGetValue(Expression, out value) ? value : 0;
        }

        /// <summary>The 64-bit id written in the text (0 when it is not a number).</summary>
        public long DLongFromString(string String)
        {
            long value;
            return long.TryParse(String == null ? "" : String.Trim(), out value) ? value : 0;
        }
    }
}
