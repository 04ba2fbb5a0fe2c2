using System;

namespace Telerik.WinForms.Documents.Model.Fields
{
    /// <summary>
    /// Invalid heading level range exception.
    /// </summary>
    public class InvalidHeadingLevelRangeException : ArgumentException
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="InvalidHeadingLevelRangeException"/> class.
        /// </summary>
        public InvalidHeadingLevelRangeException(string message)
            : base(message)
        {
        }
    }
}
