// Stand-in for the C++ runtime start-up's CrtImplementationDetails.ModuleLoadException: raised when a mixed-mode module
// fails to load.
using System;

namespace CrtImplementationDetails
{
    public class ModuleLoadException : Exception
    {
        public ModuleLoadException(string message) : base(message)
        {
        }

        public ModuleLoadException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
}
