// Stand-in for the C++ runtime start-up's CrtImplementationDetails.ModuleLoadExceptionHandlerException: a load failure
// that carries the second exception raised while the first was being handled.
using System;

namespace CrtImplementationDetails
{
    public class ModuleLoadExceptionHandlerException : ModuleLoadException
    {
        public ModuleLoadExceptionHandlerException(string message, Exception innerException, Exception nestedException)
            : base(message, innerException)
        {
            NestedException = nestedException;
        }

        public Exception NestedException { get; set; }
    }
}
