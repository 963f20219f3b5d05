// Stand-in for the Sentinel RMS licence SDK's exception (SentinelRMSCore.RMSException): the stand-in
// always refuses, and throws this only for a call the SDK rejects outright (bad arguments).
using System;

namespace SentinelRMSCore.RMSException
{
    public class RMSLicenseCoreException : Exception
    {
        readonly int errorCode;

        public RMSLicenseCoreException(int errorCode, string message) : base(message)
        {
            this.errorCode = errorCode;
        }

        public int getErrorCode()
        {
            return errorCode;
        }
    }
}
