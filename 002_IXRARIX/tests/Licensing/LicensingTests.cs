using System;
using IXRARIX.Core.Licensing;
using IXRARIX.Licensing;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Licensing
{
    public class LicensingTests
    {
        /// <summary>
        /// App.OnStartup's registration and licence request, up to the message box and Environment.Exit that
        /// CommercialStartup runs on a refusal: the stand-in server refuses and the program stays unlicensed.
        /// </summary>
        [Fact]
        public void CommercialStartupIsRefusedAndLeavesTheProgramUnlicensed()
        {
            Product.Construct(IXRARIXProduct.CS, "ConcreteSection", 4, "4.00.0003", new DateTime(2025, 7, 1), "0E6D");

            string refusal = LicensingServices.RequestLicense();

            Assert.StartsWith("This copy of ConcreteSection 4.00.0003 is not licensed.", refusal);
            Assert.Equal(LicenseType.None, LicenseeInformation.License);
            Assert.Equal(ProductLevel.None, LicenseeInformation.Level);
            Assert.Null(LicenseeInformation.Engineer);
        }
    }
}
