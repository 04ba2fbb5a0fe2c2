/*
 * Defines the two event-argument types used when routing a command: one for executing it and one
 * for asking whether it can execute. Both hold a non-null command and an optional parameter, fixed
 * at construction. Only the can-execute args have writable CanExecute and ContinueRouting flags,
 * which handlers set to report back.
 */
using System;

namespace System.Windows.Input
{
    public sealed class ExecutedRoutedEventArgs : EventArgs
    {
        private ICommand _command;
        private Object _parameter;

        public ICommand Command
        {
            get
            {
                return _command;
            }
        }

        public Object Parameter
        {
            get
            {
                return _parameter;
            }
        }

        internal ExecutedRoutedEventArgs(ICommand command, Object parameter)
        {
            // A null command is rejected here, so Command never returns null; the parameter may be
            // null.
            if (command == null)
            {
                throw new ArgumentNullException("command");
            }
            _command = command;
            _parameter = parameter;
        }
    }

    public sealed class CanExecuteRoutedEventArgs : EventArgs
    {
        private ICommand _command;
        private Object _parameter;
        /// <summary>
        /// Starts false, so a query that no handler answers reports the command as not executable.
        /// </summary>
        private bool _canExecute;
        private bool _continueRouting;

        public bool CanExecute
        {
            get
            {
                return _canExecute;
            }
            set
            {
                _canExecute = value;
            }
        }

        public ICommand Command
        {
            get
            {
                return _command;
            }
        }

        public bool ContinueRouting
        {
            get
            {
                return _continueRouting;
            }
            set
            {
                _continueRouting = value;
            }
        }

        public Object Parameter
        {
            get
            {
                return _parameter;
            }
        }

        internal CanExecuteRoutedEventArgs(ICommand command, Object parameter)
        {
            if (command == null)
            {
                throw new ArgumentNullException("command");
            }
            _command = command;
            _parameter = parameter;
        }
    }
}
