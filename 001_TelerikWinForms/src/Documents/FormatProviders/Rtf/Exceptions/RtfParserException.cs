using System;
namespace Telerik.WinForms.Documents.FormatProviders.Rtf.Exceptions
{
    /// <summary>
    /// An exception that provides detailed information about errors that occur while parsing RTF.
    /// </summary>
    public class RtfParserException : RtfException
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RtfParserException"/> class.
        /// </summary>
        public RtfParserException() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfParserException"/> class with a specified error message.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        public RtfParserException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfParserException"/> class with a specified error message and a reference to the inner exception that is the cause of this exception.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        /// <param name="cause">The exception that is the cause of the current exception. If not null, the current exception is raised in a catch block that handles the inner exception.</param>
        public RtfParserException(string message, Exception cause)
            : base(message, cause)
        {
        }
    }

    /// <summary>
    /// An exception that provides detailed information about errors that occur in the structure of the RTF document.
    /// </summary>
    public class RtfStructureException : RtfParserException
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RtfStructureException"/> class.
        /// </summary>
        public RtfStructureException() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfStructureException"/> class with a specified error message.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        public RtfStructureException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfStructureException"/> class with a specified error message and a reference to the inner exception that is the cause of this exception.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        /// <param name="cause">The exception that is the cause of the current exception. If not null, the current exception is raised in a catch block that handles the inner exception.</param>
        public RtfStructureException(string message, Exception cause)
            : base(message, cause)
        {
        }
    }

    /// <summary>
    /// An exception that provides detailed information about errors that occur in the nesting of groups in the RTF document.
    /// </summary>
    public class RtfBraceNestingException : RtfStructureException
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RtfBraceNestingException"/> class.
        /// </summary>
        public RtfBraceNestingException() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfBraceNestingException"/> class with a specified error message.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        public RtfBraceNestingException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfBraceNestingException"/> class with a specified error message and a reference to the inner exception that is the cause of this exception.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        /// <param name="cause">The exception that is the cause of the current exception. If not null, the current exception is raised in a catch block that handles the inner exception.</param>
        public RtfBraceNestingException(string message, Exception cause)
            : base(message, cause)
        {
        }
    }

    /// <summary>
    /// An exception that provides detailed information about errors that occur while parsing the color information of the RTF.
    /// </summary>
    public class RtfColorException : RtfException
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RtfColorException"/> class.
        /// </summary>
        public RtfColorException() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfColorException"/> class with a specified error message.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        public RtfColorException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfColorException"/> class with a specified error message and a reference to the inner exception that is the cause of this exception.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        /// <param name="cause">The exception that is the cause of the current exception. If not null, the current exception is raised in a catch block that handles the inner exception.</param>
        public RtfColorException(string message, Exception cause)
            : base(message, cause)
        {
        }
    }

    /// <summary>
    /// An exception that provides detailed information about errors that occur while reading the color table of an RTF document.
    /// </summary>
    public class RtfColorTableFormatException : RtfException
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RtfColorTableFormatException"/> class.
        /// </summary>
        public RtfColorTableFormatException() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfColorTableFormatException"/> class with a specified error message.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        public RtfColorTableFormatException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfColorTableFormatException"/> class with a specified error message and a reference to the inner exception that is the cause of this exception.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        /// <param name="cause">The exception that is the cause of the current exception. If not null, the current exception is raised in a catch block that handles the inner exception.</param>
        public RtfColorTableFormatException(string message, Exception cause)
            : base(message, cause)
        {
        }
    }

    /// <summary>
    /// An exception that provides detailed information about errors that occur while parsing RTF documents with null data stream.
    /// </summary>
    public class RtfEmptyDocumentException : RtfStructureException
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RtfEmptyDocumentException"/> class.
        /// </summary>
        public RtfEmptyDocumentException() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfEmptyDocumentException"/> class with a specified error message.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        public RtfEmptyDocumentException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfEmptyDocumentException"/> class with a specified error message and a reference to the inner exception that is the cause of this exception.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        /// <param name="cause">The exception that is the cause of the current exception. If not null, the current exception is raised in a catch block that handles the inner exception.</param>
        public RtfEmptyDocumentException(string message, Exception cause)
            : base(message, cause)
        {
        }
    }

    /// <summary>
    /// An exception that provides detailed information about errors that occur while parsing the text of an RTF document.
    /// </summary>
    public class RtfEncodingException : RtfParserException
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RtfEncodingException"/> class.
        /// </summary>
        public RtfEncodingException() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfEncodingException"/> class with a specified error message.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        public RtfEncodingException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfEncodingException"/> class with a specified error message and a reference to the inner exception that is the cause of this exception.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        /// <param name="cause">The exception that is the cause of the current exception. If not null, the current exception is raised in a catch block that handles the inner exception.</param>
        public RtfEncodingException(string message, Exception cause)
            : base(message, cause)
        {
        }
    }

    /// <summary>
    /// An exception that provides detailed information about errors that occur while reading the font table of an RTF document.
    /// </summary>
    public class RtfFontTableFormatException : RtfException
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RtfFontTableFormatException"/> class.
        /// </summary>
        public RtfFontTableFormatException() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfFontTableFormatException"/> class with a specified error message.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        public RtfFontTableFormatException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfFontTableFormatException"/> class with a specified error message and a reference to the inner exception that is the cause of this exception.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        /// <param name="cause">The exception that is the cause of the current exception. If not null, the current exception is raised in a catch block that handles the inner exception.</param>
        public RtfFontTableFormatException(string message, Exception cause)
            : base(message, cause)
        {
        }
    }

    /// <summary>
    /// An exception that provides detailed information about errors that occur while parsing hexadecimal characters in an RTF document.
    /// </summary>
    public class RtfHexEncodingException : RtfEncodingException
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RtfHexEncodingException"/> class.
        /// </summary>
        public RtfHexEncodingException() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfHexEncodingException"/> class with a specified error message.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        public RtfHexEncodingException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfHexEncodingException"/> class with a specified error message and a reference to the inner exception that is the cause of this exception.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        /// <param name="cause">The exception that is the cause of the current exception. If not null, the current exception is raised in a catch block that handles the inner exception.</param>
        public RtfHexEncodingException(string message, Exception cause)
            : base(message, cause)
        {
        }
    }

    /// <summary>
    /// An exception that provides detailed information about errors that occur when characters that were expected are missing in an RTF document.
    /// </summary>
    public class RtfMissingCharacterException : RtfStructureException
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RtfMissingCharacterException"/> class.
        /// </summary>
        public RtfMissingCharacterException() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfMissingCharacterException"/> class with a specified error message.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        public RtfMissingCharacterException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfMissingCharacterException"/> class with a specified error message and a reference to the inner exception that is the cause of this exception.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        /// <param name="cause">The exception that is the cause of the current exception. If not null, the current exception is raised in a catch block that handles the inner exception.</param>
        public RtfMissingCharacterException(string message, Exception cause)
            : base(message, cause)
        {
        }
    }

    /// <summary>
    /// An exception that provides detailed information about errors that occur while parsing multibyte hexadecimal characters in an RTF document (those are encoded in DBCS font).
    /// </summary>
    public class RtfMultiByteEncodingException : RtfEncodingException
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RtfMultiByteEncodingException"/> class.
        /// </summary>
        public RtfMultiByteEncodingException() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfMultiByteEncodingException"/> class with a specified error message.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        public RtfMultiByteEncodingException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfMultiByteEncodingException"/> class with a specified error message and a reference to the inner exception that is the cause of this exception.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        /// <param name="cause">The exception that is the cause of the current exception. If not null, the current exception is raised in a catch block that handles the inner exception.</param>
        public RtfMultiByteEncodingException(string message, Exception cause)
            : base(message, cause)
        {
        }
    }

    /// <summary>
    /// An exception that provides detailed information about errors that occur when unexpected elements are found in the RTF document.
    /// </summary>
    public class RtfUnexpectedElementException : RtfException
    {
        /// <summary>
        /// Gets the expected element name.
        /// </summary>
        public string Expected { get; private set; }

        /// <summary>
        /// Gets the actual element name that was parsed from the RTF instead of the one that was expected.
        /// </summary>
        public string Actual { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfException"/> class with the specified expected and actual element names.
        /// </summary>
        /// <param name="expected">The name of the RTF element that was expected to be parsed and processed.</param>
        /// <param name="actual">The name of the RTF element that was parsed from the RTF instead of the expected one.</param>
        public RtfUnexpectedElementException(string expected, string actual)
            : this(expected, actual, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfException"/> class with the specified expected and actual element names and a specified error message.
        /// </summary>
        /// <param name="expected">The name of the RTF element that was expected to be parsed and processed.</param>
        /// <param name="actual">The name of the RTF element that was parsed from the RTF instead of the expected one.</param>
        /// <param name="message">The message to display to the user.</param>
        public RtfUnexpectedElementException(string expected, string actual, string message)
            : base(message)
        {
            // Both names are stored as given and may be null. The two-argument constructor passes
            // a null message, and in that case the base Exception supplies its default text.
            this.Expected = expected;
            this.Actual = actual;
        }
    }

    /// <summary>
    /// An exception that provides detailed information about errors that occur while parsing Unicode hexadecimal characters in an RTF document.
    /// </summary>
    public class RtfUnicodeEncodingException : RtfEncodingException
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RtfUnicodeEncodingException"/> class.
        /// </summary>
        public RtfUnicodeEncodingException() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfUnicodeEncodingException"/> class with a specified error message.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        public RtfUnicodeEncodingException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RtfUnicodeEncodingException"/> class with a specified error message and a reference to the inner exception that is the cause of this exception.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        /// <param name="cause">The exception that is the cause of the current exception. If not null, the current exception is raised in a catch block that handles the inner exception.</param>
        public RtfUnicodeEncodingException(string message, Exception cause)
            : base(message, cause)
        {
        }
    }
}
