/*
 * Lists the API versions, with Unknown first so that default(APIVersion) is Unknown.
 */
namespace WooCommerceNET
{
    public enum APIVersion
    {
        Unknown,
        Legacy,
        Version1,
        Version2
    }
}
