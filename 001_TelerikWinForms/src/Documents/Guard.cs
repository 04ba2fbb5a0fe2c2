using System;

namespace Telerik.WinForms.Documents.Utils
{
    /// <summary>
    /// Argument checks that throw the usual exceptions.
    /// </summary>
    internal static class Guard
    {
        public static void ThrowExceptionIfNull(object value, string parameterName)
        {
            if (value == null)
            {
                throw new ArgumentNullException(parameterName);
            }
        }

        public static void ThrowExceptionIfNull<T>(T value, string parameterName) where T : class
        {
            ThrowExceptionIfNull((object)value, parameterName);
        }

        public static void ThrowExceptionIfNullOrEmpty(string value, string parameterName)
        {
            if (string.IsNullOrEmpty(value))
            {
                throw new ArgumentException("The value cannot be null or empty.", parameterName);
            }
        }

        public static void ThrowExceptionIfFalse(bool condition, string message)
        {
            if (!condition)
            {
                throw new ArgumentException(message);
            }
        }

        public static void ThrowExceptionIfTrue(bool condition, string message)
        {
            ThrowExceptionIfFalse(!condition, message);
        }

        /// <summary>Throws when the condition does not have the expected value.</summary>
        public static void ThrowExceptionIfConditionNotSatisfied(bool condition, bool expected, string message)
        {
            ThrowExceptionIfConditionNotSatisfied(condition == expected, message);
        }

        public static void ThrowExceptionIfConditionNotSatisfied(bool condition, string message)
        {
            if (!condition)
            {
                throw new InvalidOperationException(message);
            }
        }

        public static void ThrowExceptionIfLessThan<T>(T lowerBound, T value, string parameterName) where T : IComparable<T>
        {
            if (value.CompareTo(lowerBound) < 0)
            {
                throw new ArgumentOutOfRangeException(parameterName);
            }
        }

        /// <summary>
        /// The bounds come first, as the callers pass them: (min, max, value, name).
        /// </summary>
        public static void ThrowExceptionIfNotInRange<T>(T min, T max, T value, string parameterName) where T : IComparable<T>
        {
            if (value.CompareTo(min) < 0 || value.CompareTo(max) > 0)
            {
                throw new ArgumentOutOfRangeException(parameterName);
            }
        }
    }
}
