/*
 * Holds JSON endpoint names for verifying login, creating and searching products, and closing
 * sessions.
 */
using System;

class EMSURLConstants
{
    public const String VERIFY_LOGIN_URL = "verifyLogin.json";
    public const String CREATE_PRODUCT_URL = "createProduct.json";
    public const String SEARCH_PRODUCT_URL = "searchProducts.json";
    public const String CLOSESESSION_URL = "closeSession.json";
}
