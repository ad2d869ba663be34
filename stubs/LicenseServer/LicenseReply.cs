// Stand-in for the licence server's answer to a licence request. Only the stand-in server makes
// one, and it makes only refusals: Granted is false and the licensee fields stay empty.
namespace LicenseServer
{
    public class LicenseReply
    {
        internal LicenseReply(string message)
        {
            Message = message;
        }

        public bool Granted { get; }
        public string Message { get; }
        public string Engineer { get; }
        public string Company { get; }
        public string Email { get; }
        public int LicenseId { get; }
        /// <summary>The licence type (the program's LicenseType) as a number.</summary>
        public int LicenseType { get; }
        /// <summary>The product level (the program's ProductLevel) as a number.</summary>
        public int ProductLevel { get; }
        /// <summary>When a granted licence ends.</summary>
        public System.DateTime Expires { get; }
    }
}
