/*
 * Carries a reply's desc and code when its stat reads fail; the base Message is left at its
 * default.
 */
using System;

namespace com.quaderel.api
{
    public class EMSException : Exception
    {
        public string errorCode { get; private set; }
        public string errorDesc { get; private set; }

        public EMSException(string errorDesc, string errorCode)
        {
            this.errorCode = errorCode;
            this.errorDesc = errorDesc;
        }
    }
}
