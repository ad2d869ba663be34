using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// Debug-build checks. A failed check is only reported (to the log, and to an attached
    /// debugger); the code goes on. In release builds the calls are left out.
    /// </summary>
    public static class Debugging
    {
        [Conditional("DEBUG")]
        public static void AssertObject(this object value, string message)
        {
            if (value == null)
                Fail(message);
        }

        [Conditional("DEBUG")]
        public static void AssertCondition(bool condition, string message)
        {
            if (!condition)
                Fail(message);
        }

        [Conditional("DEBUG")]
        public static void CheckCondition(bool condition)
        {
            if (!condition)
                Fail("condition failed");
        }

        [Conditional("DEBUG")]
        public static void AssertString(string value, string message)
        {
            if (string.IsNullOrEmpty(value))
                Fail(message);
        }

        /// <summary>
        /// Checks the value is not null and passes it on.
        /// </summary>
        public static T TeeAssertObject<T>(this T value, string message) where T : class
        {
            AssertObject(value, message);
            return value;
        }

        /// <summary>
        /// The message of the exception and of each inner exception, outermost first.
        /// </summary>
        public static IEnumerable<string> GetExceptionMessages(this Exception exception)
        {
            for (var e = exception; e != null; e = e.InnerException)
                yield return e.Message;
        }

        private static void Fail(string message)
        {
            Log.Error("Assertion failed: " + message + "\n" + new StackTrace(2, true));
            if (Debugger.IsAttached)
                Debugger.Break();
        }
    }
}
