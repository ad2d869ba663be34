using System.Diagnostics;

namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// Decides whether the program catches unhandled exceptions itself to report the crash.
    /// </summary>
    public static class CrashHandler
    {
        /// <summary>
        /// True unless a debugger is attached: under a debugger a crash stops in the debugger where
        /// it happened rather than being reported and ending the program.
        /// </summary>
        public static bool HandleCrashes()
        {
            return !Debugger.IsAttached;
        }
    }
}
