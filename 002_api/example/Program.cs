using System;
using System.Xml;
using com.quaderel.api;

namespace EMSExample
{
    /// <summary>
    /// Uses the EMS client as a caller would: signs in with a user name and password, then makes a
    /// call of each kind with the token it got and prints what comes back. The server is named in
    /// App.config.
    /// </summary>
    internal class Program
    {
        private static void Main(string[] args)
        {
            string userName = args.Length > 0 ? args[0] : "admin";
            string password = args.Length > 1 ? args[1] : "secret";
            EMSWrapper<XmlDocument> ems = new EMSWrapper<XmlDocument>();

            // verifyLogin does not throw; a failed sign-in comes back as a token with isError set.
            EMSToken token = ems.verifyLogin(userName, password);
            Console.WriteLine("verifyLogin: isError={0} ErrorMessage={1}", token.isError, token.ErrorMessage);

            // sign-in and sessions
            Show("loginByProductKey", () => ems.loginByProductKey(token, "PK-0001"));
            Show("loginByEID", () => ems.loginByEID(token, "EID-0001"));
            Show("loginByContact", () => ems.loginByContact(token, "contact@example.com", password));
            // catalogue
            Show("addNamespace", () => ems.addNamespace(token, "Tools", null, null, "example namespace"));
            Show("searchFeatures", () => ems.searchFeatures(token, null, "Tools", "asc", 10, "featureName", null, 1));
            Show("searchLicenseModelList", () => ems.searchLicenseModelList(token, "asc", null, 10, null, 1));
            Show("searchProducts", () => ems.searchProducts(token, "Tools", null, null, "asc", 10, "productName", null, null, 1));
            Show("searchSuites", () => ems.searchSuites(token, "Tools", null, null, "asc", 10, null, null, null, 1));
            Show("getEntityCustomAttributes", () => ems.getEntityCustomAttributes(token, 1, 1));
            // customers, contacts, users, roles, channel partners
            Show("searchCustomers", () => ems.searchCustomers(token, "Acme", "asc", 10, null, null, null, 1));
            Show("getContactByEmailId", () => ems.getContactByEmailId(token, "contact@example.com"));
            Show("userList", () => ems.userList(token, "asc", 10, null, 1));
            Show("roleList", () => ems.roleList(token, userName, "asc", 10, 1));
            Show("channelPartnerList", () => ems.channelPartnerList(token, null, null, "asc", 10, null, null, 1));
            // entitlements and line items
            Show("createEntitlement", () => ems.createEntitlement(token, DateTime.Today, null, "1", null, null, "true",
                DateTime.Today.AddYears(1), false, "true", "contact@example.com"));
            Show("searchEntitlements", () => ems.searchEntitlements(token, null, 1, null, "asc", 10, null, null, null, 1));
            Show("getEntitlementItemByProductKey", () => ems.getEntitlementItemByProductKey(token, "PK-0001"));
            // activations, revocations, certificates, permission tickets
            Show("getActivationByAid", () => ems.getActivationByAid(token, "AID-0001"));
            Show("createRevocationRequest", () => ems.createRevocationRequest(token, "LICENSE", "AID-0001"));
            Show("getEntitlementCertificateHTML", () => ems.getEntitlementCertificateHTML(token, 1));
            Show("getPermissionTicketByRID", () => ems.getPermissionTicketByRID(token, "RID-0001"));
            // release info and locales
            Show("releaseInfo", () => ems.releaseInfo(token));
            Show("getLocales", () => ems.getLocales(token));
            Show("closeSession", () => ems.closeSession(token));

            Console.WriteLine("dateFormat: {0}", ems.dateFormat(DateTime.Today));
        }

        /// <summary>Prints the reply, or the service's refusal with its code and description.</summary>
        private static void Show(string name, Func<XmlDocument> call)
        {
            try
            {
                XmlDocument reply = call();
                Console.WriteLine("{0}: {1}", name, reply.OuterXml);
            }
            catch (EMSException ex)
            {
                Console.WriteLine("{0}: refused, errorCode={1} errorDesc={2}", name, ex.errorCode, ex.errorDesc);
            }
        }
    }
}
