// Stand-in for the host's throwing helper on exceptions (Bentley.Exceptions, `throw new X(...).Throw()`): the exception
// goes through the throwing policy and comes back to be thrown.
using System;

namespace Bentley.Exceptions
{
    public static class ExceptionThrowing
    {
        public static T Throw<T>(this T exception) where T : Exception
        {
            return ThrowingPolicy.Apply(exception);
        }
    }
}
