// Stand-in for the host's registry of UI event hooks (Bentley.EC.Controls.EventHookManager), for 019's navigator roots:
// an event of an application goes to the registered hooks naming it, in registration order, until one handles it.
using System;
using System.Collections.Generic;

namespace Bentley.EC.Controls
{
    public static class EventHookManager
    {
        private static readonly List<IEventHookHandler> hooks = new List<IEventHookHandler>();

        public static void RegisterEventHook(IEventHookHandler handler)
        {
            if (!hooks.Contains(handler))
                hooks.Add(handler);
        }

        public static void UnregisterEventHook(IEventHookHandler handler)
        {
            hooks.Remove(handler);
        }

        /// <summary>Sends the event; true when a hook handled it (returnCode is the handler's).</summary>
        public static bool SendEvent(string application, int hookCode, object args, out int returnCode)
        {
            returnCode = 0;
            foreach (IEventHookHandler hook in hooks.ToArray())
            {
                if (hook.ApplicationTypes != null && Array.IndexOf(hook.ApplicationTypes, application) >= 0
                    && hook.EventCallback(application, hookCode, args, ref returnCode))
                    return true;
            }
            return false;
        }
    }
}
