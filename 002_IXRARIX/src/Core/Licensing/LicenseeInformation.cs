namespace IXRARIX.Core.Licensing
{
    /// <summary>
    /// Who the running program is licensed to, and how. Only the licensing services fill it, from the licence
    /// server's grant; without one the program is unlicensed (License None, Level None, no licensee).
    /// </summary>
    public static class LicenseeInformation
    {
        public static string Engineer { get; internal set; }
        public static string Company { get; internal set; }
        public static string Email { get; internal set; }
        public static int LicenseID { get; internal set; }
        public static LicenseType License { get; internal set; }
        public static ProductLevel Level { get; internal set; }

        /// <summary>
        /// The licence type as it is shown to the user.
        /// </summary>
        public static string LicenseText(LicenseType type)
        {
            switch (type)
            {
                case LicenseType.Commercial:
                    return "Commercial";
                case LicenseType.FreeTrial:
                    return "Free Trial";
                case LicenseType.Educational:
                    return "Educational";
                case LicenseType.BetaTest:
                    return "Beta Test";
                default:
                    return "Unlicensed";
            }
        }
    }
}
