using System;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Provides data for the <see cref="DocumentEditorsCollection.UntrackableCommandExecuting"/> event.
    /// </summary>
    public class UntrackableCommandExecutingEventArgs : EventArgs
    {
        /// <summary>
        /// Gets or sets a value indicating whether the command should continue execution.
        /// </summary>
        public bool ShouldContinue
        {
            // Defaults to true, so a handler must set it to false to stop the command.
            get;
            set;
        }

        /// <summary>
        /// Gets the description of the untrackable command.
        /// </summary>
        public string Description
        {
            get;
            // Set only through the constructor.
            private set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether the event has been handled.
        /// </summary>
        public bool Handled
        {
            get;
            // Starts false; nothing here sets it.
            set;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="UntrackableCommandExecutingEventArgs"/> class.
        /// </summary>
        /// <param name="description">The description.</param>
        public UntrackableCommandExecutingEventArgs(string description)
        {
            this.Description = description;
            this.ShouldContinue = true;
        }
    }
}
