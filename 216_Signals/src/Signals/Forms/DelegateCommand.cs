/*
 * Adapts a parameterless callback to the WPF ICommand interface, with one IsEnabled flag deciding
 * whether bound controls may run it. Setting IsEnabled raises CanExecuteChanged so those controls
 * re-query CanExecute.
 */
using System;
using System.Windows.Input;

namespace Signals.Forms
{
    public class DelegateCommand : ICommand
    {
        #region Delegates and Events

        // Events
        public event EventHandler CanExecuteChanged;

        // Delegates
        public delegate void SimpleEventHandler();

        #endregion

        #region Members

        // Private Members
        private SimpleEventHandler handler;
        /// <summary>
        /// Starts true, so a new command can execute until IsEnabled is set to false.
        /// </summary>
        private bool isEnabled = true;

        #endregion

        #region Constructor

        public DelegateCommand(SimpleEventHandler handler)
        {
            this.handler = handler;
        }

        #endregion

        #region Private Methods

        private void OnCanExecuteChanged()
        {
            if (CanExecuteChanged != null)
            {
                CanExecuteChanged(this, EventArgs.Empty);
            }
        }

        #endregion

        #region ICommand Implementation

        bool ICommand.CanExecute(object arg)
        {
            return IsEnabled;
        }

        void ICommand.Execute(object arg)
        {
            // The command parameter is ignored; only the callback given to the constructor runs.
            handler();
        }

        #endregion

        #region Public Methods

        public bool IsEnabled
        {
            get
            {
                return isEnabled;
            }
            set
            {
                isEnabled = value;
                // Raised on every assignment, even when the value does not change.
                OnCanExecuteChanged();
            }
        }

        #endregion
    }
}
