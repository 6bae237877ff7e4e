/*
 * Lists the request methods a RestClient call can use.
 */
namespace HttpUtils
{
    public enum HttpVerb
    {
        GET,
        POST,
        PUT,
        DELETE
    }
}
