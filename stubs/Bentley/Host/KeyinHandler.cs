// Stand-in host's entry of a key-in table: the key-in words and the (string unparsed) method they run.
using System;
using System.Reflection;

namespace Bentley.Host
{
    public sealed class KeyinHandler
    {
        public KeyinHandler(string keyin, MethodInfo method)
        {
            Words = keyin.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
            Method = method;
        }

        public string[] Words { get; }
        public MethodInfo Method { get; }
    }
}
