using System.IO;
using System.Web;
using System.Web.SessionState;

namespace CsTests
{
    /// <summary>Does the web host's part: a current HttpContext with a session holding the given values.</summary>
    public static class Web
    {
        public static StringWriter Begin(params (string Key, object Value)[] session)
        {
            var output = new StringWriter();
            var context = new HttpContext(new HttpRequest("", "http://localhost/", ""), new HttpResponse(output));
            var container = new HttpSessionStateContainer("test", new SessionStateItemCollection(), new HttpStaticObjectsCollection(),
                20, true, HttpCookieMode.UseCookies, SessionStateMode.InProc, false);
            SessionStateUtility.AddHttpSessionStateToContext(context, container);
            foreach (var (key, value) in session) context.Session[key] = value;
            HttpContext.Current = context;
            return output;
        }
    }
}
