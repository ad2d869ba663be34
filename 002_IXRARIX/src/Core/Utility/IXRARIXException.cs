using System;

namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// An error raised by the program's own code: a case it does not handle, or data it cannot read.
    /// </summary>
    public class IXRARIXException : Exception
    {
        public IXRARIXException(string message)
            : base(message)
        {
        }
    }
}
