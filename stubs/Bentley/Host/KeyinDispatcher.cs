// Stand-in for the host's key-in dispatch: a typed key-in runs the host key-in or the loaded add-in's key-in-table entry
// whose words match its first words (case-insensitive, the longest match wins); the rest of the line is handed on as
// the handler's unparsed string.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace Bentley.Host
{
    /// <summary>
    /// Matches a typed key-in against the host key-ins and the loaded add-ins' key-in tables. Host
    /// key-ins are found once, by reflection over this assembly's static methods that carry
    /// HostKeyin. Every word of a handler must equal a typed word, ignoring case, and the handler
    /// with the most words wins. The trimmed text after those words is passed as its one string
    /// argument, and an exception the handler throws is printed rather than passed on.
    /// </summary>
    public static class KeyinDispatcher
    {
        private static List<KeyinHandler> hostKeyins;

        private static List<KeyinHandler> HostKeyins
        {
            get
            {
                if (hostKeyins == null)
                {
                    hostKeyins = new List<KeyinHandler>();
                    foreach (Type type in typeof(KeyinDispatcher).Assembly.GetTypes())
                        foreach (MethodInfo method in type.GetMethods(BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic))
                            foreach (HostKeyinAttribute attribute in method.GetCustomAttributes(typeof(HostKeyinAttribute), false))
                                hostKeyins.Add(new KeyinHandler(attribute.Words, method));
                }
                return hostKeyins;
            }
        }

        public static void Dispatch(string keyin)
        {
            keyin = (keyin ?? string.Empty).Trim();
            if (keyin.Length == 0)
                return;
            HostRuntime.Print("> " + keyin);
            string[] words = keyin.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);

            KeyinHandler best = null;
            foreach (KeyinHandler handler in HostKeyins.Concat(HostRuntime.AddIns.SelectMany(a => a.Keyins)))
            {
                if (Matches(handler, words) && (best == null || handler.Words.Length > best.Words.Length))
                    best = handler;
            }
            if (best == null)
            {
                HostRuntime.Print("Unknown key-in: " + keyin);
                return;
            }
            string unparsed = Rest(keyin, best.Words.Length);
            try
            {
                best.Method.Invoke(null, new object[] { unparsed });
            }
            catch (TargetInvocationException ex)
            {
                HostRuntime.Print("Key-in failed: " + ex.InnerException.GetType().Name + ": " + ex.InnerException.Message);
            }
        }

        private static bool Matches(KeyinHandler handler, string[] words)
        {
            if (handler.Words.Length == 0 || handler.Words.Length > words.Length)
                return false;
            for (int i = 0; i < handler.Words.Length; i++)
                if (!string.Equals(handler.Words[i], words[i], StringComparison.OrdinalIgnoreCase))
                    return false;
            return true;
        }

        /// <summary>The text after the first <paramref name="count"/> words, as typed.</summary>
        private static string Rest(string keyin, int count)
        {
            int i = 0;
            for (int w = 0; w < count; w++)
            {
                while (i < keyin.Length && char.IsWhiteSpace(keyin[i])) i++;
                while (i < keyin.Length && !char.IsWhiteSpace(keyin[i])) i++;
            }
            return keyin.Substring(i).Trim();
        }

        /// <summary>Splits a key-in argument into words, keeping "quoted text" as one word without its quotes.</summary>
        public static List<string> SplitArguments(string unparsed)
        {
            List<string> result = new List<string>();
            int i = 0;
            while (i < unparsed.Length)
            {
                if (char.IsWhiteSpace(unparsed[i])) { i++; continue; }
                if (unparsed[i] == '"')
                {
                    int end = unparsed.IndexOf('"', i + 1);
                    if (end < 0) end = unparsed.Length;
                    result.Add(unparsed.Substring(i + 1, end - i - 1));
                    i = end + 1;
                }
                else
                {
                    int start = i;
                    while (i < unparsed.Length && !char.IsWhiteSpace(unparsed[i])) i++;
                    result.Add(unparsed.Substring(start, i - start));
                }
            }
            return result;
        }
    }
}
