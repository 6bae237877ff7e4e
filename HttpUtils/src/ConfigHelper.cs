/*
 * Exposes two appSettings values. Each read goes back to the configuration, and a missing key
 * yields null.
 */
using System.Configuration;

namespace HttpUtils
{
    public static class ConfigHelper
    {
        
            /// <summary>
            /// Base address that ConnectFactory appends its query string to.
            /// </summary>
            public static string ProlinkUrl
            {
                get
                {
                    return ConfigurationManager.AppSettings["restUrl"];
                }
            }

            public static string ProlinkKey
            {
                get
                {
                    return ConfigurationManager.AppSettings["proLinkKey"];
                }
            }
        
    }
}
