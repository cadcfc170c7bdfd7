// Stand-in for the host's EC query options (Bentley.DgnPlatformNET.DgnEC.ECQueryProcessFlags). The stand-in's
// property queries give the same instances whichever flags are passed.
using System;

namespace Bentley.DgnPlatformNET.DgnEC
{
    [Flags]
    public enum ECQueryProcessFlags
    {
        None = 0,
        Standard = 1,
        CustomAttributes = 2,
        UseCache = 4,
        IncludeMultiple = 8,
        IncludeUnsupported = 16,
        /// <summary>Every class (194).</summary>
        SearchAllClasses = 32,
        /// <summary>The element's primary (host) and custom (item) instances (019).</summary>
        Primary = Standard,
        Custom = CustomAttributes
    }
}
