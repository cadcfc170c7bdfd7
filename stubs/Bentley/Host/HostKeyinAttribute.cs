// Stand-in host's own key-ins: marks a static (string unparsed) method as the host key-in with these words.
using System;

namespace Bentley.Host
{
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public sealed class HostKeyinAttribute : Attribute
    {
        public HostKeyinAttribute(string words)
        {
            Words = words;
        }

        public string Words { get; }
    }
}
