using System;

namespace System.Windows.Input
{
    public delegate void ExecutedRoutedEventHandler(object sender, ExecutedRoutedEventArgs e);

    public delegate void CanExecuteRoutedEventHandler(object sender, CanExecuteRoutedEventArgs e);

    /// <summary>
    /// A named command of an owner type that runs through the command bindings of the element it targets. It
    /// has no target of its own, so as a plain ICommand it cannot execute.
    /// </summary>
    public class RoutedCommand : ICommand
    {
        public RoutedCommand(string name, Type ownerType)
        {
            this.Name = name;
            this.OwnerType = ownerType;
        }

        public event EventHandler CanExecuteChanged;

        public string Name { get; private set; }

        public Type OwnerType { get; private set; }

        bool ICommand.CanExecute(object parameter)
        {
            return false;
        }

        void ICommand.Execute(object parameter)
        {
        }

        protected void OnCanExecuteChanged()
        {
            EventHandler handler = this.CanExecuteChanged;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }
    }

    /// <summary>
    /// A routed command with the text a menu or button shows for it.
    /// </summary>
    public class RoutedUICommand : RoutedCommand
    {
        public RoutedUICommand(string text, string name, Type ownerType)
            : base(name, ownerType)
        {
            this.Text = text;
        }

        public string Text { get; set; }
    }

    /// <summary>
    /// Binds a command to the handlers that execute it and report whether it can execute, for one element.
    /// </summary>
    public class CommandBinding
    {
        public CommandBinding(ICommand command, ExecutedRoutedEventHandler executed, CanExecuteRoutedEventHandler canExecute)
        {
            this.Command = command;
            this.Executed += executed;
            this.CanExecute += canExecute;
        }

        public ICommand Command { get; private set; }

        public event ExecutedRoutedEventHandler Executed;

        public event CanExecuteRoutedEventHandler CanExecute;
    }
}
