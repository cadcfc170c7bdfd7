/*
 * Event payload that carries one WPF Key value, fixed at construction because its setter is
 * private.
 */
using System;
using System.Windows.Input;

namespace DesktopWPFAppLowLevelKeyboardHook
    {
    public class KeyPressedArgs: EventArgs
        {
        public Key KeyPressed
            {
            get; private set;
            }

        public KeyPressedArgs(Key key)
            {
            KeyPressed = key;
            }
        }
    }
