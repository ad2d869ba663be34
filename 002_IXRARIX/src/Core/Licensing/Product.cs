using System;

namespace IXRARIX.Core.Licensing
{
    /// <summary>
    /// The identity of the running product. Construct registers it once at start, before licensing, and
    /// Information gives it to everything after.
    /// </summary>
    public class Product
    {
        public static Product Information { get; private set; }

        public IXRARIXProduct P { get; }
        public string Name { get; }
        public int MajorVersion { get; }
        public string ProductBuild { get; }
        /// <summary>
        /// The date of this build; the licence server weighs it against the licence's terms.
        /// </summary>
        public DateTime BuildDate { get; }
        /// <summary>
        /// The product's code at the licence server.
        /// </summary>
        public string ProductCode { get; }

        private Product(IXRARIXProduct p, string name, int majorVersion, string productBuild, DateTime buildDate, string productCode)
        {
            P = p;
            Name = name;
            MajorVersion = majorVersion;
            ProductBuild = productBuild;
            BuildDate = buildDate;
            ProductCode = productCode;
        }

        public static void Construct(IXRARIXProduct p, string name, int majorVersion, string productBuild, DateTime buildDate, string productCode)
        {
            Information = new Product(p, name, majorVersion, productBuild, buildDate, productCode);
        }
    }
}
