using System;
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
            // The application's folder and web.config, as Mono's host marks them: once a context is current,
            // ConfigurationManager reads through Mono's web configuration, which fails without them.
            var domain = AppDomain.CurrentDomain;
            File.Copy(domain.SetupInformation.ConfigurationFile, Path.Combine(domain.BaseDirectory, "web.config"), true);
            domain.SetData(".appPath", domain.BaseDirectory);
            domain.SetData(".appVPath", "/");
            domain.SetData(".:!MonoAspNetHostedApp!:.", "yes");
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
