/*
 * Provides an in-place action that runs a command key-in, appending the target object's instance
 * id. The constructors without an ActionFunction install KeyInActionFunction, so invoking the
 * action sends the key-in text to the input queue. Availability hides the action when the command
 * filter rejects the key-in. The input manager is looked up once and cached for all instances.
 */
using Bentley.RalmeNo.Objects.Presentation;
using Bentley.RalmeNo.Graphics;
using Bentley.RalmeNo.Objects.Data;

namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// Performs a Keyin action
    /// </summary>
    public class InPlaceKeyInAction : InPlaceAction
    {
        private string m_keyIn;
        private static IInputManager s_inputManager;

        public InPlaceKeyInAction(string keyIn, string actionName, ActionFunction actionFunction, IObjectSpace objectSpace, ObjectKey ecKey)
            : base(actionName, actionFunction, objectSpace, ecKey)
        {
            this.KeyIn = keyIn;
        }

        public InPlaceKeyInAction(string keyIn, string actionName, ActionFunction actionFunction, IObjectSpace objectSpace, ObjectKey ecKey, string iconName)
            : base(actionName, actionFunction, objectSpace, ecKey, iconName)
        {
            this.KeyIn = keyIn;
        }

        public InPlaceKeyInAction(string keyIn, string actionName, ActionFunction actionFunction, IObjectSpace objectSpace, ObjectKey ecKey, string iconName, InPlaceAction parent)
            : base(actionName, actionFunction, objectSpace, ecKey, iconName, parent)
        {
            this.KeyIn = keyIn;
        }
        /// <summary>
        /// Base receives null, then the constructor installs KeyInActionFunction so invoking the
        /// action sends KeyIn.
        /// </summary>
        public InPlaceKeyInAction(string keyIn, string actionName, IObjectSpace objectSpace, ObjectKey ecKey, string iconName)
            : base(actionName, null, objectSpace, ecKey, iconName)
        {
            this.KeyIn = keyIn;
            this.ActionFunction = new ActionFunction(KeyInActionFunction);
        }
        public InPlaceKeyInAction(string keyIn, string actionName, IObjectSpace objectSpace, ObjectKey ecKey, string iconName, InPlaceAction parent)
            : base(actionName, null, objectSpace, ecKey, iconName, parent)
        {
            this.KeyIn = keyIn;
            this.ActionFunction = new ActionFunction(KeyInActionFunction);
        }
        public override InPlaceActionAvailability Availability
        {
            get
            {
                // A key-in the command filter rejects makes the action NoWhere regardless of the
                // base value; the setter only changes the base value.
                if (!CommandFilter.CommandAvailable(this.KeyIn))
                    return InPlaceActionAvailability.NoWhere;

                return base.Availability;
            }
            set
            {
                base.Availability = value;
            }
        }

        public string KeyIn
        {
            get
            {
                return m_keyIn;
            }
            set
            {
                m_keyIn = value;
            }
        }

        private void KeyInActionFunction(IObjectSpace objectSpace, ObjectKey ecKey)
        {
            if (ecKey == null)
            {
                return;
            }
            string keyInString;
            // Object-space keys whose object is not resolved send nothing; other keys send KeyIn
            // with an empty argument.
            if (ecKey.IsObjectSpaceKey)
            {
                var inst = objectSpace.GetObject(ecKey);
                if (!ObjectHandlerManager.Instance.IsResolved(objectSpace, inst))
                    return;
                
                keyInString = InstanceIdHelper.GetInstanceId(ecKey);
            }
            else
            {
                keyInString = string.Empty;
            }

            // With KeyIn "X" and a non-object-space key, the queued text is "X " with a trailing
            // space; End places it after already queued input.
            InputManager.SendKeyin(this.KeyIn + " " + keyInString, InputQueuePosition.End);
        }

        private static IInputManager InputManager
        {
            get
            {
                // The service is resolved on first use and kept in a static field; if the lookup
                // yields null, the next access tries again.
                if (s_inputManager == null)
                    s_inputManager = RalmeNo.ServiceManager.Instance.GetService<IInputManager>();

                return s_inputManager;
            }
        }
    }
}
