using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Xml;
using com.quaderel.api;

/// <summary>
/// Every public call follows the same steps. It builds a string-to-string parameter map, sends it
/// to the named endpoint through HTTPSession with the session token and HTTP method, and passes the
/// reply to EMSUtil.CheckForError. The reply is returned only after that check. T is the form the
/// reply is returned in.
/// </summary>
public class EMSWrapper<T>
{
    /// <summary>
    ///  The constructor validates whether the Generic Type (T) used by user is one of Dictionary, string,Dataset and XmlDocument only.
    /// </summary>
    public EMSWrapper()
    {
        // The type check runs in the constructor, so an unsupported T is reported when the wrapper
        // is created rather than on the first call.
        EMSUtil.checkForEMSWrapperType(typeof(T));
    }

    /// <summary>
    ///  This method logs in to the account using a product key.
    /// </summary>
    public T loginByProductKey(EMSToken token, string productKey)
    {
        // The product key is sent as the only parameter. The token passed in is given to the
        // session together with it.
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("productKey", productKey);
        HTTPSession<T> httpSession = new HTTPSession<T>("loginByProductKey.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        // The result is returned only after CheckForError has examined it. Whatever that check
        // raises reaches the caller, unlike in verifyLogin.
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method takes account's admin portal login name and password as parameter and returns a session token.
    /// </summary>
    public EMSToken verifyLogin(string userName, string password)
    {
        // Both credentials go into the parameter map as plain strings. No token is passed below,
        // because this call is what produces one.
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("userName", userName);
        paramMap.Add("password", password);
        // token stays null until either a token is built from the reply or one of the catch blocks
        // creates an error token.
        EMSToken token = null;
        try
        {
            // A null token is passed here because this call is the login that produces the token.
            HTTPSession<T> httpSession = new HTTPSession<T>("verifyLogin.xml", paramMap, null, "POST", true);
            T apiOutput = httpSession.processRequest();
            // verifyLogin never lets an exception escape. If the request returns null, GetType
            // throws a NullReferenceException here, and the general catch below turns it into a
            // token with isError set. Callers must check isError on the returned token instead of
            // wrapping the call in try/catch.
            // The branch is chosen by the upper-cased simple type name, not by typeof comparisons.
            // Only the names STRING, DATASET and XMLDOCUMENT are matched. For any other T, output
            // stays empty and none of the HandleError branches below run.
            string typeName = apiOutput.GetType().Name.ToUpper();

            // Starting from an empty string, not null, lets the Length test below run even when no
            // branch matched. That case counts as a failed login rather than a crash.
            string output = "";
            if (typeName.Equals("STRING"))
                output = EMSUtil.formEmsToken((string)(object)apiOutput);
            else if (typeName.Equals("DATASET"))
            {
                // The double cast through object is needed because C# will not cast an
                // unconstrained generic T straight to DataSet. The cast only succeeds because the
                // type name was checked on the line above.
                output = EMSUtil.formEmsToken((DataSet)(object)apiOutput);
            }
            else if (typeName.Equals("XMLDOCUMENT"))
            {
                output = EMSUtil.formEmsToken((XmlDocument)(object)apiOutput);
            }
            // An empty token text means the response held no session token, so the response is
            // treated as an error payload and given to HandleError. A non-empty value is wrapped
            // as the session token used by every other call.
            if (output.Length != 0)
            {
                token = new EMSToken(output);
            }
            else
            {
                // These checks repeat the type test above because the earlier branch has already
                // been left. Exactly one of them can match for a given T.
                if (typeName.Equals("STRING"))
                    EMSUtil.HandleError((string)(object)apiOutput);   
                if (typeName.Equals("DATASET"))
                    EMSUtil.HandleError((DataSet)(object)apiOutput);      
                if (typeName.Equals("XMLDOCUMENT"))
                    EMSUtil.HandleError((XmlDocument)(object)apiOutput);    
            }
        }
        catch(EMSException ex)
        {
            // A fresh token is built here because the token variable may still be null at the
            // point of failure. The caller always gets a non-null token back from these catch
            // paths.
            token = new EMSToken();
            token.ErrorMessage = ex.errorDesc;
            token.isError = true;
        }
        catch (Exception ex)
        {
            token = new EMSToken();
            token.ErrorMessage = ex.Message;
            token.isError = true;
        }
        return token;
    }

    /// <summary>
    ///  This method invalidates the session token passed as argument.
    /// </summary>
    public T closeSession(EMSToken token)
    {
        // The map stays empty, so the only thing identifying the session to close is the token
        // itself.
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        HTTPSession<T> httpSession = new HTTPSession<T>("closeSession.xml", paramMap, token, "POST", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method allows admin to login to account using eid.
    /// </summary>
    public T loginByEID(EMSToken token, string eid)
    {
        // This uses an existing token together with the eid to log in at entitlement level.
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("eid", eid);
        HTTPSession<T> httpSession = new HTTPSession<T>("loginByEID.xml", paramMap, token, "POST", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method allows admin to login to account using contact emailid and password.
    /// </summary>
    public T loginByContact(EMSToken token, string emailId, string password)
    {
        // The contact's email and password are sent under the keys "emailId" and "password".
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("emailId", emailId);
        paramMap.Add("password", password);
        HTTPSession<T> httpSession = new HTTPSession<T>("loginByContact.xml", paramMap, token, "POST", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method provides the entire details of the channel partners associated with the account.
    /// </summary>
    public T channelPartnerList(EMSToken token, string refId2, string refId1, string sortOrder, int? pageSize, string sortCol, string channelPartnerName, int? pageIndex)
    {
        // Null string filters are added as null values. Dictionary allows null values, so how they
        // are sent is left to HTTPSession.
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("refId2", refId2);
        paramMap.Add("refId1", refId1);
        paramMap.Add("sortOrder", sortOrder);
        // Convert.ToString on a null int? boxes to a null object and returns an empty string. This
        // gives the same "" that the other methods produce with an explicit null check. For
        // example, pageSize 25 is sent as "25" and pageSize null is sent as "".
        paramMap.Add("pageSize", Convert.ToString(pageSize));
        paramMap.Add("sortCol", sortCol);
        paramMap.Add("channelPartnerName", channelPartnerName);
        paramMap.Add("pageIndex", Convert.ToString(pageIndex));
        HTTPSession<T> httpSession = new HTTPSession<T>("channelPartnerList.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method lists all the all the details of the users belonging to an account in the admin panel.
    /// </summary>
    public T userList(EMSToken token, string sortOrder, int? pageSize, string roleId, int? pageIndex)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("sortOrder", sortOrder);
        // A null page number is sent as an empty string rather than left out, so the key is always
        // present in the request. Dictionary.Add throws on a duplicate key, so each parameter name
        // may be added only once per map.
        paramMap.Add("pageSize", pageSize == null ? "" : pageSize.ToString());
        paramMap.Add("roleId", roleId);
        paramMap.Add("pageIndex", pageIndex == null ? "" : pageIndex.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("userList.xml", paramMap, token, "GET", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method returns the user name , account email, address and role information of a specific user, who's username is specified in the API.
    /// </summary>
    public T userProfile(EMSToken token, string userName)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("userName", userName);
        HTTPSession<T> httpSession = new HTTPSession<T>("userProfile.xml", paramMap, token, "GET", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method fetches the custom attribute list for a given entity(Product/License Model/Feature/Suite) .
    /// </summary>
    public T getEntityCustomAttributes(EMSToken token, int? templateType, int? entityId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // templateType and entityId are sent as decimal text, or "" when null.
        paramMap.Add("templateType", templateType == null ? "" : templateType.ToString());
        paramMap.Add("entityId", entityId == null ? "" : entityId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("getEntityCustomAttributes.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This methed fetches the list of products/suites/feature/license model based on the input given .
    /// </summary>
    public T searchEntityByCustomAttribute(EMSToken token, string attributeName, int? templateType, string attributeValue)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("attributeName", attributeName);
        paramMap.Add("templateType", templateType == null ? "" : templateType.ToString());
        paramMap.Add("attributeValue", attributeValue);
        HTTPSession<T> httpSession = new HTTPSession<T>("searchEntityByCustomAttribute.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method lets the admin to update the custom attribute of the entity(license model/suite/product/feature/cartitem).
    /// </summary>
    public T updateCustomAttribute(EMSToken token, string customAttribute)
    {
        // customAttribute is sent as one preformatted string. No structure is built or checked on
        // the client.
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("customAttribute", customAttribute);
        HTTPSession<T> httpSession = new HTTPSession<T>("updateCustomAttribute.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method gets the basic information about the suite identified by a suite ID.
    /// </summary>
    public T getSuiteById(EMSToken token, int? suiteId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("suiteId", suiteId == null ? "" : suiteId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("getSuiteById.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method gets the basic information about the suite identified by a suite name and version.
    /// </summary>
    public T getSuiteByNameAndVer(EMSToken token, string suiteName, string suiteVersion)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("suiteName", suiteName);
        paramMap.Add("suiteVersion", suiteVersion);
        HTTPSession<T> httpSession = new HTTPSession<T>("getSuiteByNameAndVer.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method enables you to create a new Suite under a given namespace within the given account.
    /// </summary>
    public T createSuite(EMSToken token, string namespaceName, string refId2, string productIds,
        string refId1, string suiteDescription, string suiteName, string suiteVersion)
    {
        // productIds is a single string, so a list of ids must already be joined by the caller.
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("namespaceName", namespaceName);
        paramMap.Add("refId2", refId2);
        paramMap.Add("productIds", productIds);
        paramMap.Add("refId1", refId1);
        paramMap.Add("suiteDescription", suiteDescription);
        paramMap.Add("suiteName", suiteName);
        paramMap.Add("suiteVersion", suiteVersion);
        HTTPSession<T> httpSession = new HTTPSession<T>("createSuite.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method offers the search functionality for liscensing suite.
    /// </summary>
    public T searchSuites(EMSToken token, string namespaceName, string refId2, string refId1, string sortOrder, int? pageSize, string sortCol, string suiteName, string suiteVersion, int? pageIndex)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("namespaceName", namespaceName);
        paramMap.Add("refId2", refId2);
        paramMap.Add("refId1", refId1);
        paramMap.Add("sortOrder", sortOrder);
        paramMap.Add("pageSize", pageSize == null ? "" : pageSize.ToString());
        paramMap.Add("sortCol", sortCol);
        paramMap.Add("suiteName", suiteName);
        paramMap.Add("suiteVersion", suiteVersion);
        paramMap.Add("pageIndex", pageIndex == null ? "" : pageIndex.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("searchSuites.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method fetches the roles created by the account's admin with a comprehensive description about his permits and access. 
    /// </summary>
    public T roleList(EMSToken token, string username, string sortOrder, int? pageSize, int? pageIndex)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // The argument is named username, but the service key is "userName" with a capital N. Keys
        // are sent exactly as written here, so the casing must stay as it is.
        paramMap.Add("userName", username);
        paramMap.Add("sortOrder", sortOrder);
        paramMap.Add("pageSize", pageSize == null ? "" : pageSize.ToString());
        paramMap.Add("pageIndex", pageIndex == null ? "" : pageIndex.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("roleList.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }


    /// <summary>
    ///  This method fetches the roleProfile.
    /// </summary>
    public T roleProfile(EMSToken token, string roleid)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("roleid", roleid);
        HTTPSession<T> httpSession = new HTTPSession<T>("roleProfile.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This mehtod associates a feature with the product.
    /// </summary>
    public T associateFeaturesWithProduct(EMSToken token, string featureIds, int? productId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // featureIds is passed through as one string. The caller builds the list format the
        // service expects.
        paramMap.Add("featureIds", featureIds);
        paramMap.Add("productId", productId == null ? "" : productId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("associateFeaturesWithProduct.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }


    /// <summary>
    ///  The method disassociates the feature from the product which is previously associated with.
    /// </summary>
    public T disAssociateFeaturesFromProduct(EMSToken token, string featureIds, int? productId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("featureIds", featureIds);
        paramMap.Add("productId", productId == null ? "" : productId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("disAssociateFeaturesFromProduct.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }


    /// <summary>
    ///  This method lets you create a new lisencing product.
    /// </summary>
    public T createProduct(EMSToken token, string productName, string productVersion, string productDescription,
        string namespaceName, string featureIds, string refId1, string refId2)
    {
        // The order of Add calls does not matter to the Dictionary. Only each key being unique
        // matters.
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("productName", productName);
        paramMap.Add("productVersion", productVersion);
        paramMap.Add("productDescription", productDescription);
        paramMap.Add("namespaceName", namespaceName);
        paramMap.Add("refId1", refId1);
        paramMap.Add("refId2", refId2);
        paramMap.Add("featureIds", featureIds);
        HTTPSession<T> httpSession = new HTTPSession<T>("createProduct.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method gets the basic information about the product identified by a product name and version.
    /// </summary>
    public T getProductByNameAndVer(EMSToken token, string productVersion, string productName)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("productVersion", productVersion);
        paramMap.Add("productName", productName);
        HTTPSession<T> httpSession = new HTTPSession<T>("getProductByNameAndVer.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method gets the basic information about the product identified by a productId.
    /// </summary>
    public T getProductById(EMSToken token, int? productId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("productId", productId == null ? "" : productId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("getProductById.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method offers the search functionality for liscensing product.
    /// </summary>
    public T searchProducts(EMSToken token, string namespaceName, string refId2, string refId1, string sortOrder, int? pageSize, string sortCol, string productVersion, string productName, int? pageIndex)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("namespaceName", namespaceName);
        paramMap.Add("refId2", refId2);
        paramMap.Add("refId1", refId1);
        paramMap.Add("sortOrder", sortOrder);
        paramMap.Add("pageSize", pageSize == null ? "" : pageSize.ToString());
        paramMap.Add("sortCol", sortCol);
        paramMap.Add("productVersion", productVersion);
        paramMap.Add("productName", productName);
        paramMap.Add("pageIndex", pageIndex == null ? "" : pageIndex.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("searchProducts.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method moves the product to its next lifecycle stage.
    /// </summary>
    public T changeProductLifeCycleStage(EMSToken token, int? productId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // Only the id is sent. The service decides which stage comes next.
        paramMap.Add("productId", productId == null ? "" : productId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("changeProductLifeCycleStage.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method is used to associate ref Id's with the entities(License Model/Suite/Product/Feature/CartItem).
    /// </summary>
    public T updateCatalogRefIds(EMSToken token, string refId2, string refId1, int? entityId, string entityType)
    {
        // entityType is sent as free text next to a numeric entityId. Null entityId becomes "".
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("refId2", refId2);
        paramMap.Add("refId1", refId1);
        paramMap.Add("entityId", entityId == null ? "" : entityId.ToString());
        paramMap.Add("entityType", entityType);
        HTTPSession<T> httpSession = new HTTPSession<T>("updateCatalogRefIds.xml", paramMap, token, "POST" , false);

        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method creates a new licensing namespace.
    /// </summary>
    public T addNamespace(EMSToken token, string namespaceName, string refId2, string refId1, string namespaceDescription)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("namespaceName", namespaceName);
        paramMap.Add("refId2", refId2);
        paramMap.Add("refId1", refId1);
        paramMap.Add("namespaceDescription", namespaceDescription);
        HTTPSession<T> httpSession = new HTTPSession<T>("addNamespace.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method updates the description and ref id's of a namespce in an account.
    /// </summary>
    public T updateNamespace(EMSToken token, string refId2, int? namespaceId, string refId1, string namespaceDescription)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("refId2", refId2);
        paramMap.Add("namespaceId", namespaceId == null ? "" : namespaceId.ToString());
        paramMap.Add("refId1", refId1);
        paramMap.Add("namespaceDescription", namespaceDescription);
        HTTPSession<T> httpSession = new HTTPSession<T>("updateNamespace.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method lets the admin to remove the existing namespace from his account.
    /// </summary>
    public T deleteNamespace(EMSToken token, int? namespaceId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("namespaceId", namespaceId == null ? "" : namespaceId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("deleteNamespace.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method searches the license models.
    /// </summary>
    public T searchLicenseModelList(EMSToken token, string sortOrder, int? enfId, int? pageSize, string sortCol, int? pageIndex)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("sortOrder", sortOrder);
        // enfId follows the same rule as the paging values: null is sent as "".
        paramMap.Add("enfId", enfId==null?"":enfId.ToString());
        paramMap.Add("pageSize", pageSize == null ? "" : pageSize.ToString());
        paramMap.Add("sortCol", sortCol);
        paramMap.Add("pageIndex", pageIndex == null ? "" : pageIndex.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("searchLicenseModelList.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method returns the license model id and name for a given license model id .
    /// </summary>
    public T getLicenseModelById(EMSToken token, int? lmId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("lmId", lmId==null?"":lmId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("getLicenseModelById.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method fetches the featrure details by feature id.
    /// </summary>
    public T viewFeatureById(EMSToken token, int? featureId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("featureId", featureId == null ? "" : featureId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("viewFeatureById.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method is used to add a new feature to namespace.
    /// </summary>
    public T addFeature(EMSToken token, string featureName, string namespaceName, string refId2, string licenseModelIds, string refId1, string featureDescription, string defaultLicenseModelId, string version)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("featureName", featureName);
        paramMap.Add("namespaceName", namespaceName);
        paramMap.Add("refId2", refId2);
        paramMap.Add("licenseModelIds", licenseModelIds);
        paramMap.Add("refId1", refId1);
        paramMap.Add("featureDescription", featureDescription);
        paramMap.Add("defaultLicenseModelId", defaultLicenseModelId);
        paramMap.Add("version", version);
        HTTPSession<T> httpSession = new HTTPSession<T>("addFeature.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method fetches the features list for the given namspaces with basic information like featurename,featureversion.
    /// </summary>
    public T searchFeatures(EMSToken token, string featureName, string namespaceName, string sortOrder, int? pageSize, string sortCol, string version, int? pageIndex)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("featureName", featureName);
        paramMap.Add("namespaceName", namespaceName);
        paramMap.Add("sortOrder", sortOrder);
        paramMap.Add("pageSize", pageSize == null ? "" : pageSize.ToString());
        paramMap.Add("sortCol", sortCol);
        paramMap.Add("version", version);
        paramMap.Add("pageIndex", pageIndex == null ? "" : pageIndex.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("searchFeatures.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method offers update fuctionality for feature description per accounts.
    /// </summary>
    public T updateFeatureDescription(EMSToken token, string featureDescription,int? featureId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("featureDescription", featureDescription);
        paramMap.Add("featureId", featureId==null?"":featureId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("updateFeatureDescription.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method lets the user update the features with different liscensing models associated with that namespace.
    /// </summary>
    public T updateFeatureLMAssociation(EMSToken token, int? licenseModelIds, int? featureId, int? defaultLicenseModelId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // licenseModelIds is a single int? here, so at most one id can be sent through this
        // method, as decimal text.
        paramMap.Add("licenseModelIds", licenseModelIds == null ? "" : licenseModelIds.ToString());
        paramMap.Add("featureId", featureId == null ? "" : featureId.ToString());
        paramMap.Add("defaultLicenseModelId", defaultLicenseModelId == null ? "" : defaultLicenseModelId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("updateFeatureLMAssociation.xml", paramMap, token, "POST", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method lets the user to remove a feature from the namespace.
    /// </summary>
    public T deleteFeature(EMSToken token, int? featureId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("featureId", featureId == null ? "" : featureId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("deleteFeature.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method converts the Date into EMS API format (yyyy-mm-dd).
    /// </summary>
    public string dateFormat(DateTime? date)
    {
        string month;
        string day;
        // Months 1 to 9 get a leading zero so the month is always two digits. For example, March
        // gives "03" and December gives "12".
        if (date.Value.Month <= 9)
        {
            month = "0" + date.Value.Month;
        }
        else
        {
            month = date.Value.Month.ToString();
        }
        // Days are padded the same way as months. For example, day 5 gives "05" and day 28 gives
        // "28".
        if (date.Value.Day <= 9)
        {
            day = "0" + date.Value.Day;
        }
        else
        {
            day = date.Value.Day.ToString();
        }

        // Only month and day are padded; the year is written as its plain integer. For example, 5
        // March 2024 gives "2024-03-05". Any time-of-day part of the DateTime is dropped.
        return string.Format("{0}-{1}-{2}", date.Value.Year, month , day);
    }

    /// <summary>
    ///  The method generates a new entitlement idendifier, for a given customer ID and account information.
    /// </summary>
    public T createEntitlement(EMSToken token, DateTime? startDate, string refId2, string customerId,
        int? userRegistration, string refId1, string revokeAllowed, DateTime? endDate,
        bool? isTest, string activationAllowed, string contactEmailId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // Dates are formatted on the client before sending, so the service only ever receives the
        // yyyy-mm-dd form or an empty string.
        paramMap.Add("startDate", startDate == null ? "" : dateFormat(startDate));
        paramMap.Add("refId2", refId2);
        paramMap.Add("customerId", customerId);
        // userRegistration is sent as decimal text, or "" when null.
        paramMap.Add("userRegistration", userRegistration == null ? "" : userRegistration.ToString());
        paramMap.Add("refId1", refId1);
        // revokeAllowed and activationAllowed are strings, so the caller supplies the exact text
        // the service expects.
        paramMap.Add("revokeAllowed", revokeAllowed);
        paramMap.Add("endDate", endDate == null ? "" : dateFormat(endDate));
        // bool?.ToString() gives "True" or "False" with a capital first letter, never lower case.
        // A null value is sent as "".
        paramMap.Add("isTest", isTest == null ? "" : isTest.ToString());
        paramMap.Add("activationAllowed", activationAllowed);
        paramMap.Add("contactEmailId", contactEmailId);
        HTTPSession<T> httpSession = new HTTPSession<T>("createEntitlement.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method switches the life cycle stage of a draft entitlement to live.
    /// </summary>
    public T commitEntitlement(EMSToken token, int? entId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("entId", entId == null ? "" : entId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("commitEntitlement.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method is used to fetch the entitlement list.
    /// </summary>
    public T searchEntitlements(EMSToken token, string refId2, int? customerId, string refId1, string sortOrder,
        int? pageSize, string sortCol, string lifecycleState, string contactEmailId, int? pageIndex)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("refId2", refId2);
        paramMap.Add("customerId", customerId == null ? "" : customerId.ToString());
        paramMap.Add("refId1", refId1);
        paramMap.Add("sortOrder", sortOrder);
        paramMap.Add("pageSize", pageSize == null ? "" : pageSize.ToString());
        paramMap.Add("sortCol", sortCol);
        paramMap.Add("lifecycleState", lifecycleState);
        paramMap.Add("contactEmailId", contactEmailId);
        paramMap.Add("pageIndex", pageIndex == null ? "" : pageIndex.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("searchEntitlements.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method fetches the Entitlement information about an entitlement of a specific entitlement using its LineItemId,entitlement date , expiry date, product keys etc.
    /// </summary>
    public T getEntitlementItemById(EMSToken token, int? lineItemId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("lineItemId", lineItemId == null ? "" : lineItemId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("getEntitlementItemById.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method fetches the Entitlement item information using its product key.
    /// </summary>
    public T getEntitlementItemByProductKey(EMSToken token, string productKey)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("productKey", productKey);
        HTTPSession<T> httpSession = new HTTPSession<T>("getEntitlementItemByProductKey.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }


    /// <summary>
    ///  This method allows the end user to block or unlock the usage of the product keys or line items.
    /// </summary>
    public T changeLineItemStatus(EMSToken token, int? lineItemId, bool? allowLogin)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("lineItemId", lineItemId == null ? "" : lineItemId.ToString());
        // allowLogin is sent as "True" or "False", or "" when null.
        paramMap.Add("allowLogin", allowLogin == null ? "" : allowLogin.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("changeLineItemStatus.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method allows the user to update the status (allow login) of the product keys.
    /// </summary>
    public T changeProductKeyStatus(EMSToken token, string productKey, bool? allowLogin)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("productKey", productKey);
        paramMap.Add("allowLogin", allowLogin == null ? "" : allowLogin.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("changeProductKeyStatus.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method updates the activation state for an entitlement and its line item.
    /// </summary>
    public T changeEntitlementActivationState(EMSToken token, int? entId, string activationAllowed)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("entId", entId == null ? "" : entId.ToString());
        paramMap.Add("activationAllowed", activationAllowed);
        HTTPSession<T> httpSession = new HTTPSession<T>("changeEntitlementActivationState.xml", paramMap, token, "POST", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method recharges an entitlement associated with the account by given amount and creates corresponding line items.
    /// </summary>
    public T rechargeEntitlement(EMSToken token, int? entId, int? rechargeAmount)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("entId", entId == null ? "" : entId.ToString());
        // rechargeAmount is sent as decimal text. A negative int would be sent unchanged, because
        // no range is checked here.
        paramMap.Add("rechargeAmount", rechargeAmount == null ? "" : rechargeAmount.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("rechargeEntitlement.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method recharges the already existing line items with new quantity and end date.
    /// </summary>
    public T renewEntitlement(EMSToken token, string renewEntItems, int? entId, DateTime? renewDate)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // renewEntItems is passed through as preformatted text. Only renewDate is formatted on the
        // client.
        paramMap.Add("renewEntItems", renewEntItems);
        paramMap.Add("entId", entId == null ? "" : entId.ToString());
        paramMap.Add("renewDate", renewDate == null ? "" : dateFormat(renewDate));
        HTTPSession<T> httpSession = new HTTPSession<T>("renewEntitlement.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method renews the line items with new license model and end date.
    /// </summary>
    public T renewLineItem(EMSToken token, string cascadeExitingLMDates, bool? endDateNeverExpire, DateTime? renewDate, int? lineItemId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // ToLower is called directly on the argument, so a null cascadeExitingLMDates throws
        // NullReferenceException before any request is made. The value is sent in lower case, for
        // example "TRUE" becomes "true".
        paramMap.Add("cascadeExitingLMDates", cascadeExitingLMDates.ToLower());
        // A null endDateNeverExpire is sent as "" rather than "False", which leaves the choice to
        // the service.
        paramMap.Add("endDateNeverExpire", endDateNeverExpire == null ? "" : endDateNeverExpire.ToString());
        paramMap.Add("renewDate", renewDate == null ? "" : dateFormat(renewDate));
        paramMap.Add("lineItemId", lineItemId == null ? "" : lineItemId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("renewLineItem.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method fetches the entitlement certificate in HTML format.
    /// </summary>
    public T getEntitlementCertificateHTML(EMSToken token, int? entId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("entId", entId == null ? "" : entId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("getEntitlementCertificateHTML.xml", paramMap, token, "GET", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method fetches the license certificate of an activation in HTML format.
    /// </summary>
    public T getLicenseCertificateHTML(EMSToken token, int? activationId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("activationId", activationId == null ? "" : activationId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("getLicenseCertificateHTML.xml", paramMap, token, "GET", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method updates the entitlement information like the end date, entitlement id and entitlement parameters.
    /// </summary>
    public T updateEntitlement(EMSToken token, DateTime? startDate, string refId2, string customerId,
        int? userRegistration, int? entId, string refId1, string revokeAllowed, DateTime? endDate,
        int? credit, string activationAllowed, string contactEmailId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // updateEntitlement shares the date and flag formatting of createEntitlement and adds
        // entId and credit as decimal text.
        paramMap.Add("startDate", startDate == null ? "" : dateFormat(startDate));
        paramMap.Add("refId2", refId2);
        paramMap.Add("customerId", customerId);
        paramMap.Add("userRegistration", userRegistration == null ? "" : userRegistration.ToString());
        paramMap.Add("entId", entId == null ? "" : entId.ToString());
        paramMap.Add("refId1", refId1);
        paramMap.Add("revokeAllowed", revokeAllowed);
        paramMap.Add("endDate", endDate == null ? "" : dateFormat(endDate));
        paramMap.Add("credit", credit == null ? "" : credit.ToString());
        paramMap.Add("activationAllowed", activationAllowed);
        paramMap.Add("contactEmailId", contactEmailId);
        HTTPSession<T> httpSession = new HTTPSession<T>("updateEntitlement.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method fetches entitlement eid,entitlement information,line items, product keys etc using entitlement id.
    /// </summary>
    public T getEntitlementDetailsById(EMSToken token, bool? fetchCompleteEID, int? entId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // fetchCompleteEID is sent as "True" or "False", or "" when null.
        paramMap.Add("fetchCompleteEID", fetchCompleteEID == null ? "" : fetchCompleteEID.ToString());
        paramMap.Add("entId", entId == null ? "" : entId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("getEntitlementDetailsById.xml", paramMap, token, "GET", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method updates the Entitlement Item information using lineItemId and other parameters like the start date, end date, cost and license type.
    /// </summary>
    public T updateEntitlementItem(EMSToken token, DateTime? startDate, DateTime? endDate, int? lineItemId, int? cost, int? licenseType)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // Both dates go through dateFormat only when they are not null. Otherwise "" is sent.
        paramMap.Add("startDate", startDate == null ? "" : dateFormat(startDate));
        paramMap.Add("endDate", endDate == null ? "" : dateFormat(endDate));
        paramMap.Add("lineItemId", lineItemId == null ? "" : lineItemId.ToString());
        paramMap.Add("cost", cost == null ? "" : cost.ToString());
        paramMap.Add("licenseType", licenseType == null ? "" : licenseType.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("updateEntitlementItem.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method adds a new entitlement item.
    /// </summary>
    public T addEntitlementItem(EMSToken token, string entitlementItem)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // The whole line item is sent as one string under "entitlementItem". editEntitlementItem
        // sends the same key to a different endpoint.
        paramMap.Add("entitlementItem", entitlementItem);
        HTTPSession<T> httpSession = new HTTPSession<T>("addEntitlementItem.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method edits the existing line item information.
    /// </summary>
    public T editEntitlementItem(EMSToken token, string entitlementItem)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("entitlementItem", entitlementItem);
        HTTPSession<T> httpSession = new HTTPSession<T>("editEntitlementItem.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method removes the existing line item.
    /// </summary>
    public T removeEntitlementItem(EMSToken token, string lineItemId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // lineItemId is already a string here. The null test maps null to "", and any other value
        // is sent unchanged.
        paramMap.Add("lineItemId", lineItemId == null ? "" : lineItemId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("removeEntitlementItem.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method recharges the line items with either selecting the unlimited quantity option or overridden quantity option.
    /// </summary>
    public T rechargeLineItem(EMSToken token, int? amount, bool? quantityUnlimited, bool? allowOverride, int? lineItemId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // Each nullable number or flag becomes "" when null, so every key is always present in the
        // request.
        paramMap.Add("amount", amount == null ? "" : amount.ToString());
        paramMap.Add("quantityUnlimited", quantityUnlimited == null ? "" : quantityUnlimited.ToString());
        paramMap.Add("allowOverride", allowOverride == null ? "" : allowOverride.ToString());
        paramMap.Add("lineItemId", lineItemId == null ? "" : lineItemId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("rechargeLineItem.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method updates the entitlement feature attributes for all features in the entitlement.
    /// </summary>
    public T updateEntitlementAttributeForAllFeatures(EMSToken token, int? attrId, int? entId, string featureIds, string attrValue)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // attrId and entId are sent as decimal text, and featureIds and attrValue are sent as they
        // are.
        paramMap.Add("attrId", attrId == null ? "" : attrId.ToString());
        paramMap.Add("entId", entId == null ? "" : entId.ToString());
        paramMap.Add("featureIds", featureIds);
        paramMap.Add("attrValue", attrValue);
        HTTPSession<T> httpSession = new HTTPSession<T>("updateEntitlementAttributeForAllFeatures.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method updates the product feature entitlement custom attributes for given entitlement.
    /// </summary>
    public T updateProductFeatureEntitlementAttributes(EMSToken token, int? attrId, int? entId, string featureIds,
        int? suiteId, string attrValue, int? productId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("attrId", attrId == null ? "" : attrId.ToString());
        paramMap.Add("entId", entId == null ? "" : entId.ToString());
        // featureIds is a string and ToString is called on it without a null check. A null
        // featureIds therefore throws NullReferenceException before the request, unlike the other
        // string parameters in this class, which are added as they are.
        paramMap.Add("featureIds", featureIds.ToString());
        paramMap.Add("suiteId", suiteId == null ? "" : suiteId.ToString());
        paramMap.Add("attrValue", attrValue);
        paramMap.Add("productId", productId == null ? "" : productId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("updateProductFeatureEntitlementAttributes.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method lets you update the contact information associated with the entitlement.
    /// </summary>
    public T updateEntitlementContact(EMSToken token, int? contactId, int? entId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("contactId", contactId == null ? "" : contactId.ToString());
        paramMap.Add("entId", entId == null ? "" : entId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("updateEntitlementContact.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method fetches the previous activation details for a given entitlement .
    /// </summary>
    public T getPreviousActivations(EMSToken token, int? entId, int? lineItemId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("entId", entId == null ? "" : entId.ToString());
        paramMap.Add("lineItemId", lineItemId == null ? "" : lineItemId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("getPreviousActivations.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }



    /// <summary>
    ///  The method fetches the entitlement line item's feature atrributes and customizations for a given lineItem
    /// </summary>
    public T getEntFeatureLMAttributes(EMSToken token, int? featureId, int? lineItemId, int? productId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("featureId", featureId == null ? "" : featureId.ToString());
        paramMap.Add("lineItemId", lineItemId == null ? "" : lineItemId.ToString());
        paramMap.Add("productId", productId == null ? "" : productId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("getEntFeatureLMAttributes.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }


    /// <summary>
    ///  The method sets the entitlement line item's feature atrributes and customizations for a given lineItem.
    /// </summary>
    public T setEntFeatureLMAttributes(EMSToken token, string entFeatureLMAttributes)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("entFeatureLMAttributes", entFeatureLMAttributes);
        HTTPSession<T> httpSession = new HTTPSession<T>("setEntFeatureLMAttributes.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method lets you create a revocation request for an activation.
    /// </summary>
    public T createRevocationRequest(EMSToken token, string licenseString, string aid)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // The license string and aid are sent unchanged under "licenseString" and "aid".
        paramMap.Add("licenseString", licenseString);
        paramMap.Add("aid", aid);
        HTTPSession<T> httpSession = new HTTPSession<T>("createRevocationRequest.xml", paramMap, token, "POST", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method is used to flag the item as revoked .
    /// </summary>
    public T MarkRevoked(EMSToken token, string licenseString, string aid)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("licenseString", licenseString);
        paramMap.Add("aid", aid);
        HTTPSession<T> httpSession = new HTTPSession<T>("MarkRevoked.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method lets the user upload the revocation ticket for a revocation request. 
    /// </summary>
    public T uploadRevocationOutput(EMSToken token, string revokeTicket, string rid)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // The revoke ticket is sent as one string with its rid.
        paramMap.Add("revokeTicket", revokeTicket);
        paramMap.Add("rid", rid);
        HTTPSession<T> httpSession = new HTTPSession<T>("uploadRevocationOutput.xml", paramMap, token, "POST", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method lets the admin fetch the permission ticket using rid.
    /// </summary>
    public T getPermissionTicketByRID(EMSToken token, string rid)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("rid", rid);
        HTTPSession<T> httpSession = new HTTPSession<T>("getPermissionTicketByRID.xml", paramMap, token, "GET", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method fetches the list of entitlements associated with the contact.
    /// </summary>
    public T searchContactEntitlement(EMSToken token, string startDate, string emailId, string sortOrder,
        int? pageSize, string sortCol, string endDate, int? pageIndex)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // In this method startDate and endDate are strings. They are sent as given and are not
        // passed through dateFormat.
        paramMap.Add("startDate", startDate);
        paramMap.Add("emailId", emailId);
        paramMap.Add("sortOrder", sortOrder);
        paramMap.Add("pageSize", pageSize == null ? "" : pageSize.ToString());
        paramMap.Add("sortCol", sortCol);
        paramMap.Add("endDate", endDate);
        paramMap.Add("pageIndex", pageIndex == null ? "" : pageIndex.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("searchContactEntitlement.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method fetches the list of entitlements associated with the admin account.
    /// </summary>
    public T searchEntitlementsV11(EMSToken token, string refId2, int? customerId, string refId1, string sortOrder,
        int? pageSize, string sortCol, string lifecycleState, string contactEmailId, int? pageIndex)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("refId2", refId2);
        paramMap.Add("customerId", customerId == null ? "" : customerId.ToString());
        paramMap.Add("refId1", refId1);
        paramMap.Add("sortOrder", sortOrder);
        paramMap.Add("pageSize", pageSize == null ? "" : pageSize.ToString());
        paramMap.Add("sortCol", sortCol);
        paramMap.Add("lifecycleState", lifecycleState);
        paramMap.Add("contactEmailId", contactEmailId);
        paramMap.Add("pageIndex", pageIndex == null ? "" : pageIndex.ToString());
        // The V11 methods use the same parameter names as the matching XML calls but target a
        // .json endpoint. The result is still returned as T and goes through the same
        // CheckForError step.
        HTTPSession<T> httpSession = new HTTPSession<T>("searchEntitlements.json", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method fetches the information about an entitlement of a specific entitlement using its LineItemId,entitlement date , expiry date, product keys etc.
    /// </summary>
    public T getEntitlementItemByIdV11(EMSToken token, int? lineItemId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("lineItemId", lineItemId == null ? "" : lineItemId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("getEntitlementItemById.json", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method fetches entitlement eid,entitlement information,line items, product keys etc using entitlement id.
    /// </summary>
    public T getEntitlementDetailsByIdV11(EMSToken token, bool? fetchCompleteEID, int? entId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("fetchCompleteEID", fetchCompleteEID == null ? "" : fetchCompleteEID.ToString());
        paramMap.Add("entId", entId == null ? "" : entId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("getEntitlementDetailsById.json", paramMap, token, "GET", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }


    /// <summary>
    ///  The method fetches the entitlement line item's feature atrributes and customizations for a given lineItem
    /// </summary>
    public T getEntFeatureLMAttributesV11(EMSToken token, int? featureId, int? lineItemId, int? productId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("featureId", featureId == null ? "" : featureId.ToString());
        paramMap.Add("lineItemId", lineItemId == null ? "" : lineItemId.ToString());
        paramMap.Add("productId", productId == null ? "" : productId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("getEntFeatureLMAttributes.json", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method fetches the previous activation details for a given entitlement .
    /// </summary>
    public T getPreviousActivationsV11(EMSToken token, int? entId, int? lineItemId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("entId", entId == null ? "" : entId.ToString());
        paramMap.Add("lineItemId", lineItemId == null ? "" : lineItemId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("getPreviousActivations.json", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method fetches the list of entitlements associated with the contact.
    /// </summary>
    public T searchContactEntitlementV11(EMSToken token, string startDate, string emailId, string sortOrder,
        int? pageSize, string sortCol, string endDate, int? pageIndex)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("startDate", startDate);
        paramMap.Add("emailId", emailId);
        paramMap.Add("sortOrder", sortOrder);
        paramMap.Add("pageSize", pageSize == null ? "" : pageSize.ToString());
        paramMap.Add("sortCol", sortCol);
        paramMap.Add("endDate", endDate);
        paramMap.Add("pageIndex", pageIndex == null ? "" : pageIndex.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("searchContactEntitlement.json", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method fetches the list of the customers defined in a user's account for the given customerName(search string).
    /// </summary>
    public T searchCustomers(EMSToken token, string customerName, string sortOrder, int? pageSize, string refId, string sortCol, string crmId, int? pageIndex)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // This method uses the single key "refId", not the refId1 and refId2 pair used by the
        // catalog calls.
        paramMap.Add("customerName", customerName);
        paramMap.Add("sortOrder", sortOrder);
        paramMap.Add("pageSize", pageSize == null ? "" : pageSize.ToString());
        paramMap.Add("refId", refId);
        paramMap.Add("sortCol", sortCol);
        paramMap.Add("crmId", crmId);
        paramMap.Add("pageIndex", pageIndex == null ? "" : pageIndex.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("searchCustomers.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method fetches the customer information of the associated customer Id defined in a valid EMS user's account.
    /// </summary>
    public T getCustomerById(EMSToken token, int? customerId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("customerId", customerId == null ? "" : customerId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("getCustomerById.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method fetches the customer information of the associated customer name defined in a valid EMS user's account.
    /// </summary>
    public T getCustomerByCustomerName(EMSToken token, string customerName)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("customerName", customerName);
        HTTPSession<T> httpSession = new HTTPSession<T>("getCustomerByCustomerName.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method deletes the customer information of the associated customer Id defined in a valid EMS user's account.
    /// </summary>
    public T deleteCustomerById(EMSToken token, int? customerId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("customerId", customerId == null ? "" : customerId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("deleteCustomerById.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method creates a customer in the user's account.
    /// </summary>
    public T createCustomer(EMSToken token, string customerName, string description, string refId,
        string crmId, string isEnabled)
    {
        // isEnabled is a string here, but it is a bool? in updateCustomer, where it is sent as
        // "True" or "False".
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("customerName", customerName);
        paramMap.Add("description", description);
        paramMap.Add("refId", refId);
        paramMap.Add("crmId", crmId);
        paramMap.Add("isEnabled", isEnabled);
        HTTPSession<T> httpSession = new HTTPSession<T>("createCustomer.xml", paramMap, token, "POST", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method updates the Customer information for the associated customer Id defined in a valid EMS user's account.
    /// </summary>
    public T updateCustomer(EMSToken token, int? customerId, string description, string refId,
        string crmId, bool? isEnabled)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("customerId", customerId == null ? "" : customerId.ToString());
        paramMap.Add("description", description);
        paramMap.Add("refId", refId);
        paramMap.Add("crmId", crmId);
        paramMap.Add("isEnabled", isEnabled == null ? "" : isEnabled.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("updateCustomer.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method returns the list of contacts matching the input criteria.
    /// </summary>
    public T searchContacts(EMSToken token, string refId2, string emailId, string customerId, string refId1,
        string sortOrder, int? pageSize, string sortCol, int? pageIndex)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("refId2", refId2);
        paramMap.Add("emailId", emailId);
        // customerId is a string in this method, unlike the int? customerId used elsewhere. Null
        // becomes "" and any other text is sent unchanged.
        paramMap.Add("customerId", customerId == null ? "" : customerId.ToString());
        paramMap.Add("refId1", refId1);
        paramMap.Add("sortOrder", sortOrder);
        paramMap.Add("pageSize", pageSize == null ? "" : pageSize.ToString());
        paramMap.Add("sortCol", sortCol);
        paramMap.Add("pageIndex", pageIndex == null ? "" : pageIndex.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("searchContacts.xml", paramMap, token, "GET", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method lets you create a new contact.
    /// </summary>
    public T createContact(EMSToken token, string billAddr, string contactNumber, string billAddrCity, string shipAddrCountry,
        string shipAddrCity, string billAddrZip, string shipAddr, string billAddrState, bool? loginAllowed,
        string shipAddrState, string contactPassword, string refId2, string emailId, string billAddrCountry,
        int? customerId, string refId1, string contactName, string shipAddrZip)
    {
        // All address fields are added as they are. Only loginAllowed and customerId are
        // converted, each to "" when null.
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("billAddr", billAddr);
        paramMap.Add("contactNumber", contactNumber);
        paramMap.Add("billAddrCity", billAddrCity);
        paramMap.Add("shipAddrCountry", shipAddrCountry);
        paramMap.Add("shipAddrCity", shipAddrCity);
        paramMap.Add("billAddrZip", billAddrZip);
        paramMap.Add("shipAddr", shipAddr);
        paramMap.Add("billAddrState", billAddrState);
        paramMap.Add("loginAllowed", loginAllowed == null ? "" : loginAllowed.ToString());
        paramMap.Add("shipAddrState", shipAddrState);
        paramMap.Add("contactPassword", contactPassword);
        paramMap.Add("refId2", refId2);
        paramMap.Add("emailId", emailId);
        paramMap.Add("billAddrCountry", billAddrCountry);
        paramMap.Add("customerId", customerId == null ? "" : customerId.ToString());
        paramMap.Add("refId1", refId1);
        paramMap.Add("contactName", contactName);
        paramMap.Add("shipAddrZip", shipAddrZip);
        HTTPSession<T> httpSession = new HTTPSession<T>("createContact.xml", paramMap, token, "POST", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method fetches the contact information of the associated contact Id defined in a valid EMS user's account.
    /// </summary>
    public T getContactById(EMSToken token, int? contactId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("contactId", contactId == null ? "" : contactId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("getContactById.xml", paramMap, token, "GET", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method fetches the contact information of the associated emailId attribute value defined in a valid EMS user's account.
    /// </summary>
    public T getContactByEmailId(EMSToken token, string emailId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("emailId", emailId);
        HTTPSession<T> httpSession = new HTTPSession<T>("getContactByEmailId.xml", paramMap, token, "GET", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method deletes the contact information of the associated contact Id defined in a valid EMS user's account.
    /// </summary>
    public T deleteContact(EMSToken token, int? contactId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("contactId", contactId == null ? "" : contactId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("deleteContact.xml", paramMap, token, "GET", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;

    }

    /// <summary>
    ///  The method associates a contact with the customer.
    /// </summary>
    public T associateContactWithCustomer(EMSToken token, int? contactId, int? customerId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("contactId", contactId == null ? "" : contactId.ToString());
        paramMap.Add("customerId", customerId == null ? "" : customerId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("associateContactWithCustomer.xml", paramMap, token, "POST", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method updates the contact information.
    /// </summary>
    public T updateContact(EMSToken token, string billAddr, string billAddrCity, string shipAddrCountry,
        string shipAddrCity, string billAddrZip, string shipAddr, string billAddrState, string shipAddrState,
        string refId2, string emailId, string billAddrCountry, int? contactId, string refId1, string contactNum,
        string contactName, bool? loginRequired, string shipAddrZip)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("billAddr", billAddr);
        paramMap.Add("billAddrCity", billAddrCity);
        paramMap.Add("shipAddrCountry", shipAddrCountry);
        paramMap.Add("shipAddrCity", shipAddrCity);
        paramMap.Add("billAddrZip", billAddrZip);
        paramMap.Add("shipAddr", shipAddr);
        paramMap.Add("billAddrState", billAddrState);
        paramMap.Add("shipAddrState", shipAddrState);
        paramMap.Add("refId2", refId2);
        paramMap.Add("emailId", emailId);
        paramMap.Add("billAddrCountry", billAddrCountry);
        paramMap.Add("contactId", contactId == null ? "" : contactId.ToString());
        paramMap.Add("refId1", refId1);
        // The argument is named contactNum, but the key sent is "contactNumber", the same key
        // createContact uses.
        paramMap.Add("contactNumber", contactNum);
        paramMap.Add("contactName", contactName);
        // The loginRequired argument is sent under the key "loginAllowed", the same key
        // createContact uses. Renaming the key would change which service field receives the
        // value.
        paramMap.Add("loginAllowed", loginRequired == null ? "" : loginRequired.ToString());
        paramMap.Add("shipAddrZip", shipAddrZip);
        HTTPSession<T> httpSession = new HTTPSession<T>("updateContact.xml", paramMap, token, "POST", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method lets you change the contact password.
    /// </summary>
    public T changeContactPassword(EMSToken token, string emailId, string newPassword, string oldPassword)
    {
        // Both old and new passwords go into the same parameter map as the email.
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("emailId", emailId);
        paramMap.Add("newPassword", newPassword);
        paramMap.Add("oldPassword", oldPassword);
        HTTPSession<T> httpSession = new HTTPSession<T>("changeContactPassword.xml", paramMap, token, "POST", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method registers the contact.
    /// </summary>
    public T registerUser(EMSToken token, string contPassword, string emailId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("contPassword", contPassword);
        paramMap.Add("emailId", emailId);
        HTTPSession<T> httpSession = new HTTPSession<T>("registerUser.xml", paramMap, token, "POST", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method fetches the release information.
    /// </summary>
    public T releaseInfo(EMSToken token)
    {
        // Nothing is sent except the token.
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        HTTPSession<T> httpSession = new HTTPSession<T>("releaseInfo.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method offers the functionality to fetch the locales supported by EMS.
    /// </summary>
    public T getLocales(EMSToken token)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        HTTPSession<T> httpSession = new HTTPSession<T>("getLocales.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method returns the activation in an edit mode for the given product keys.
    /// </summary>
    public T createActivationByProductKey(EMSToken token, string productKeys, bool? displayReadOnlyAttributes)
    {
        // productKeys is a single string, so several keys must already be joined by the caller.
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("productKeys", productKeys);
        paramMap.Add("displayReadOnlyAttributes", displayReadOnlyAttributes == null ? "" : displayReadOnlyAttributes.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("createActivationByProductKey.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method fetches a renewed license for the given activation.
    /// </summary>
    public T getRenewedLicense(EMSToken token, int? activationId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("activationId", activationId == null ? "" : activationId.ToString());
        // This is sent as a POST even though it only takes an id.
        HTTPSession<T> httpSession = new HTTPSession<T>("getRenewedLicense.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method returns the activation in an edit mode.
    /// </summary>
    public T createActivation(EMSToken token, int[] lineItemIds, bool? displayReadOnlyAttributes)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // The id array is joined into a single comma-separated string by EMSUtil and sent as one
        // "lineItemIds" parameter.
        string lineItem = EMSUtil.joinIntegerArray(lineItemIds, ",");
        paramMap.Add("lineItemIds", lineItem);
        paramMap.Add("displayReadOnlyAttributes", displayReadOnlyAttributes == null ? "" : displayReadOnlyAttributes.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("createActivation.xml", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method completes the activation request.
    /// </summary>
    public T completeActivation(EMSToken token, string groupActivation)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("groupActivation", groupActivation);
        HTTPSession<T> httpSession = new HTTPSession<T>("completeActivation.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method fetches the activation details for a given activation.
    /// </summary>
    public T getActivationById(EMSToken token, int? activationId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("activationId", activationId == null ? "" : activationId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("getActivationById.xml", paramMap, token, "GET", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method fetches the activation details for a given activation id.
    /// </summary>
    public T getActivationByAid(EMSToken token, string aid)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("aid", aid);
        HTTPSession<T> httpSession = new HTTPSession<T>("getActivationByAid.xml", paramMap, token, "GET", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method fetches the activation history for a particular entitlement .
    /// </summary>
    public T showEntitlementActivations(EMSToken token, string entId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // entId is a string here, not int?, so it is sent unchanged.
        paramMap.Add("entId", entId);
        HTTPSession<T> httpSession = new HTTPSession<T>("showEntitlementActivations.xml", paramMap, token, "GET", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method performs the basic search in a given account and returns the matching activatiion details list.
    /// </summary>
    public T searchActivations(EMSToken token, string namespaceName, string searchCriteriaValue, string searchCriteria, int? pageSize,
        string suiteId, string contactEmailId, string eid, string productId, int? pageIndex)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // suiteId, productId and eid are strings in this method and are sent unchanged. Only
        // pageSize and pageIndex are converted, each to "" when null.
        paramMap.Add("namespaceName", namespaceName);
        paramMap.Add("searchCriteriaValue", searchCriteriaValue);
        paramMap.Add("searchCriteria", searchCriteria);
        paramMap.Add("pageSize", pageSize == null ? "" : pageSize.ToString());
        paramMap.Add("suiteId", suiteId);
        paramMap.Add("contactEmailId", contactEmailId);
        paramMap.Add("eid", eid);
        paramMap.Add("productId", productId);
        paramMap.Add("pageIndex", pageIndex == null ? "" : pageIndex.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("searchActivations.xml", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }



    /// <summary>
    ///  This method fetches the activation details for a given activation.
    /// </summary>
    public T getActivationByIdV11(EMSToken token, int? activationId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("activationId", activationId == null ? "" : activationId.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("getActivationById.json", paramMap, token, "GET", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method fetches the activation details for a given activation id.
    /// </summary>
    public T getActivationByAidV11(EMSToken token, string aid)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("aid", aid);
        HTTPSession<T> httpSession = new HTTPSession<T>("getActivationByAid.json", paramMap, token, "GET", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method fetches the details of a particular activation.
    /// </summary>
    public T showActivationDetailsV11(EMSToken token, string activationId)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // activationId is a string in this V11 call and is sent unchanged.
        paramMap.Add("activationId", activationId);
        HTTPSession<T> httpSession = new HTTPSession<T>("showActivationDetails.json", paramMap, token, "GET", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  This method performs the basic search in a given account and returns the matching activatiion details list.
    /// </summary>
    public T searchActivationsV11(EMSToken token, string namespaceName, string searchCriteriaValue, string searchCriteria, int? pageSize,
        string suiteId, string contactEmailId, string eid, string productId, int? pageIndex)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        paramMap.Add("namespaceName", namespaceName);
        paramMap.Add("searchCriteriaValue", searchCriteriaValue);
        paramMap.Add("searchCriteria", searchCriteria);
        paramMap.Add("pageSize", pageSize == null ? "" : pageSize.ToString());
        paramMap.Add("suiteId", suiteId);
        paramMap.Add("contactEmailId", contactEmailId);
        paramMap.Add("eid", eid);
        paramMap.Add("productId", productId);
        paramMap.Add("pageIndex", pageIndex == null ? "" : pageIndex.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("searchActivations.json", paramMap, token, "POST", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method returns the activation in an edit mode.
    /// </summary>
    public T createActivationV11(EMSToken token, int? lineItemId, bool? displayReadOnlyAttributes)
    {
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // The V11 form takes a single lineItemId under the singular key "lineItemId", unlike
        // createActivation, which sends a joined "lineItemIds" list.
        paramMap.Add("lineItemId", lineItemId == null ? "" : lineItemId.ToString());
        paramMap.Add("displayReadOnlyAttributes", displayReadOnlyAttributes == null ? "" : displayReadOnlyAttributes.ToString());
        HTTPSession<T> httpSession = new HTTPSession<T>("createActivation.json", paramMap, token, "GET", false);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }

    /// <summary>
    ///  The method completes the activation request.
    /// </summary>
    public T completeActivationV11(EMSToken token, T activationString)
    {
        // The activation passed in is of the same type T this wrapper returns. It is turned into
        // JSON text here because the parameter map holds only strings.
        JsonFormatClass<T> jsonObject = new JsonFormatClass<T>();
        string input = jsonObject.getJsonString(activationString);
        Dictionary<string, string> paramMap = new Dictionary<string, string>();
        // The serialized activation goes as a single form value under "activationString".
        paramMap.Add("activationString", input);
        HTTPSession<T> httpSession = new HTTPSession<T>("completeActivation.json", paramMap, token, "POST", true);
        T apiOutput = httpSession.processRequest();
        EMSUtil.CheckForError(apiOutput);
        return apiOutput;
    }


}
