using System;

namespace Telerik.WinForms.Documents.FormatProviders.Rtf.Exceptions
{
    /// <summary>
    /// An exception that provides detailed information about errors related to RTF.
    /// </summary>
    public class RtfException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RtfException"/> class.
        /// </summary>
        public RtfException() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfException"/> class with a specified error message.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        public RtfException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfException"/> class with a specified error message and a reference to the inner exception that is the cause of this exception.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        /// <param name="cause">The exception that is the cause of the current exception. If not null, the current exception is raised in a catch block that handles the inner exception.</param>
        public RtfException(string message, Exception cause)
            : base(message, cause)
        {
        }
    }
}
