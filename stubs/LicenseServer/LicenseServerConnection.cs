// Stand-in for the connection to the vendor's licence server, which LicensingServices asks for a
// licence at start and gives the licence back to at exit. There is no server here: every request
// is refused, whatever product, build, date, machine or user it names.
using System;

namespace LicenseServer
{
    public static class LicenseServerConnection
    {
        /// <summary>
        /// Asks the server for a licence of the product on this machine. Always refused.
        /// </summary>
        public static LicenseReply RequestLicense(int product, string productCode, int majorVersion, string build,
                                                  DateTime buildDate, string machine, string user)
        {
            return new LicenseReply("The licence server could not be reached. No licence was granted.");
        }

        /// <summary>
        /// Gives a granted licence back to the server. Nothing is ever granted, so there is nothing to give back.
        /// </summary>
        public static void ReleaseLicense(int licenseId)
        {
        }
    }
}
