/*
 * Relative endpoint names for login check, product creation, product search and closing a session;
 * their .json suffix makes HTTPSession skip its vendor Accept header.
 */
namespace com.quaderel.api.EMSBase
{
    internal class EMSURLConstants
    {
        


        public const string VERIFY_LOGIN_URL = "verifyLogin.json";        

        public const string CREATE_PRODUCT_URL = "createProduct.json";

        public const string SEARCH_PRODUCT_URL = "searchProducts.json";

        public const string CLOSESESSION_URL = "closeSession.json";
    }
}
