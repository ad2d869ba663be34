using System;
using IXRARIX.Core.Utility;

namespace IXRARIX.Data.Management
{
    /// <summary>
    /// How long the program ran this session, reported when it exits. There is no metrics server
    /// here, so the report goes to the log.
    /// </summary>
    public class UserMetrics
    {
        private readonly string mProduct;
        private readonly DateTime mStarted = DateTime.Now;

        public UserMetrics(string product)
        {
            mProduct = product;
        }

        public void SendReport()
        {
            Log.Information(string.Format("{0} session: started {1:u}, ran {2:hh\\:mm\\:ss}", mProduct, mStarted, DateTime.Now - mStarted));
        }
    }
}
