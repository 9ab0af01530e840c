/*
 * Checks whether the current web request is addressed to the configured site and port, and
 * otherwise supplies a script tag for the page to emit.
 */
namespace solteTec
{
    using System;
    using System.Web;

    public sealed class Accredit
    {
        public const string AccreditTime = "2008-08-08";
        public const string ServiceId = "00000000-000000-00000-000";
        public const string UserName = "示例软件公司";
        public const string WebSite = "http://localhost";
        public const int WebSitePort = 80;

        public static string CheckAccredit()
        {
            return (IsAccredit ? null : "<script type='text/javascript' src='http://www.vendor.example/Accredit/NoAccredit.js'></script>");
        }

        public static bool IsAccredit
        {
            get
            {
                // Must run during an ASP.NET request, because HttpContext.Current is null outside
                // one.
                Uri uri = HttpContext.Current.Request.Url;
                // Prefix match on the lowercased URL plus an exact port, so a request to localhost
                // on port 8080 passes the prefix test but fails the port test.
                return ((uri.AbsoluteUri.ToLower().IndexOf(WebSite) == 0) && (uri.Port == WebSitePort));
            }
        }
    }
}
