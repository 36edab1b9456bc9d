using System.Configuration;
using System.IO;
using System.Reflection;
using System.Web;
using System.Web.SessionState;

namespace CsTests
{
    /// <summary>Does the web host's part: a current HttpContext with a session holding the given values.</summary>
    public static class Web
    {
        // Mono's System.Web swaps in its own configuration system with its first request; outside a web host
        // that one reads no App.config (and throws once HttpContext.Current is set), so the client one is put back.
        static readonly FieldInfo ConfigSystem = typeof(ConfigurationManager).GetField("configSystem", BindingFlags.Static | BindingFlags.NonPublic);
        static readonly object ClientConfig = ConfigSystem.GetValue(null);

        public static StringWriter Begin(params (string Key, object Value)[] session)
        {
            var output = new StringWriter();
            var context = new HttpContext(new HttpRequest("", "http://localhost/", ""), new HttpResponse(output));
            ConfigSystem.SetValue(null, ClientConfig);
            var container = new HttpSessionStateContainer("test", new SessionStateItemCollection(), new HttpStaticObjectsCollection(),
                20, true, HttpCookieMode.UseCookies, SessionStateMode.InProc, false);
            SessionStateUtility.AddHttpSessionStateToContext(context, container);
            foreach (var (key, value) in session) context.Session[key] = value;
            HttpContext.Current = context;
            return output;
        }
    }
}
