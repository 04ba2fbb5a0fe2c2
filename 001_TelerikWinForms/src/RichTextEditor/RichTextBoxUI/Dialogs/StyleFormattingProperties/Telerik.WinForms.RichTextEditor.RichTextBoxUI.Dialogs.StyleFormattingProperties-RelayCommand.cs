/*
 * Wraps a delegate as a command that runs an action with an object parameter and reports whether
 * it may run through an optional predicate. Subscribers to CanExecuteChanged are stored as weak
 * references by WeakEventHandlerManager. The command never raises that event by itself, so its
 * owner must call InvalidateCanExecute whenever the predicate's answer may have changed.
 */
using System;
using System.Collections.Generic;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties
{
    public class DelegateCommand
    {
        public DelegateCommand(Action<object> execute) : this(execute, null) { }

        /// <summary>
        /// The execute action is required and throws ArgumentNullException when null; canExecute
        /// may be null.
        /// </summary>
        public DelegateCommand(Action<object> execute, Predicate<object> canExecute)
        {
            if (execute == null)
                throw new ArgumentNullException("execute");

            this.execute = execute;
            this.canExecute = canExecute;
        }

        public event EventHandler CanExecuteChanged
        {
            add
            {
                // The handler list starts out null and is passed by reference so the helper can
                // create it on the first subscription.
                WeakEventHandlerManager.AddWeakReferenceHandler(ref this.canExecuteChangedHandlers, value);
            }
            remove
            {
                WeakEventHandlerManager.RemoveWeakReferenceHandler(this.canExecuteChangedHandlers, value);
            }
        }

        public void InvalidateCanExecute()
        {
            WeakEventHandlerManager.CallWeakReferenceHandlers(this, canExecuteChangedHandlers);
        }

        public bool CanExecute(object parameter)
        {
            // A null predicate means the command can always run, whatever the parameter.
            return canExecute == null ? true : canExecute(parameter);
        }

        public void Execute(object parameter)
        {
            this.execute(parameter);
        }

        private readonly Action<object> execute;
        private readonly Predicate<object> canExecute;
        /// <summary>
        /// Holds WeakReference entries managed only through WeakEventHandlerManager.
        /// </summary>
        private List<WeakReference> canExecuteChangedHandlers;
    }
}
