// Stand-in host key-in "define <NAME> <value>": sets a configuration variable.
namespace Bentley.Host.Keyins
{
    /// <summary>
    /// Sets the variable to the second argument or empty, then calls
    /// ConfigurationVariableMonitor.NotifyDefined.
    /// </summary>
    internal static class ConfigKeyins
    {
        [HostKeyin("define")]
        private static void Define(string unparsed)
        {
            var words = KeyinDispatcher.SplitArguments(unparsed);
            if (words.Count == 0) { HostRuntime.Print("define: variable name expected"); return; }
            HostRuntime.Variables[words[0]] = words.Count > 1 ? words[1] : string.Empty;
            HostRuntime.Print(words[0] + " = " + HostRuntime.Variables[words[0]]);
            Bentley.DgnPlatformNET.ConfigurationVariableMonitor.NotifyDefined(words[0]);
        }
    }
}
