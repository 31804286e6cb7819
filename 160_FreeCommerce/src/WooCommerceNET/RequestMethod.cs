/*
 * Lists HTTP methods numbered from HEAD=1 to DELETE=6, so the default value 0 names no member.
 */
namespace WooCommerceNET
{
    public enum RequestMethod
    {
        HEAD = 1,
        GET,
        POST,
        PUT,
        PATCH,
        DELETE,
    }
}
