using System;

namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// Applying a function to a value inside an expression.
    /// </summary>
    public static class FunctionalExtensions
    {
        public static TResult Map<T, TResult>(this T value, Func<T, TResult> function) => function(value);

        /// <summary>
        /// The function's result when the condition holds, the value unchanged otherwise.
        /// </summary>
        public static T MapIf<T>(this T value, bool condition, Func<T, T> function) => condition ? function(value) : value;

        /// <summary>
        /// Runs the action on the value and passes the value on.
        /// </summary>
        public static T Tee<T>(this T value, Action<T> action)
        {
            action(value);
            return value;
        }
    }
}
