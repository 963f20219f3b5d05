using System.Collections.Generic;
namespace com.quaderel.api
{
    /// <summary>
    /// This object represents the EMS token granted to the user at the time of login 
    /// </summary>
    public class EMSToken
    {
        /// <summary>
        /// This property is the session Id for the token
        /// </summary>
        public string SessionId { get; private set; }

        /// <summary>
        /// this property is set when there is an error in the user login, for details on error check the error message
        /// </summary>
        public bool isError { get; set; }

        /// <summary>
        /// this property contains the error message when isError is set to true.
        /// </summary>
        public string ErrorMessage { get; set; }

        /// <summary>
        /// this is reserved for future use
        /// </summary>
        public Dictionary<string, object> resultSet { get; set; }

        public EMSToken()
        {
        }

        /// <summary>
        /// SessionId can be set only here, so a token made with the parameterless constructor never
        /// carries a session cookie.
        /// </summary>
        public EMSToken(string SessionId)
        {
            this.SessionId = SessionId;
        }
    }
}
