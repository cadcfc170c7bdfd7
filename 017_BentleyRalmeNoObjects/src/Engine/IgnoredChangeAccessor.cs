/*
 * Named boolean value accessor registered under the key BCOE.IgnoredChange.
 */
using Bentley.Collections;

namespace Bentley.RalmeNo.Objects.Engine
    {
    [KeyName("BCOE.IgnoredChange")]
    internal class IgnoredChangeAccessor : NamedValueAccessor<IgnoredChangeAccessor, bool>
        {
        }
    }
