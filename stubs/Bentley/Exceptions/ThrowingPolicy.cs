// Stand-in for the host's exception policy (Bentley.Exceptions.ThrowingPolicy): Apply hands back the exception to throw,
// unchanged (the host's policy hooks are not rebuilt).
using System;

namespace Bentley.Exceptions
{
    public static class ThrowingPolicy
    {
        public static T Apply<T>(T exception) where T : Exception
        {
            return exception;
        }
    }
}
