Imports System.IO
Imports System.Web
Imports System.Web.SessionState

''' <summary>Does the web host's part: a current HttpContext with a session holding the working year.</summary>
Public Module Web

    Public Function Begin(Optional year As Integer = 0) As StringWriter
        ' The application's folder and web.config, as Mono's host marks them: once a context is current,
        ' ConfigurationManager reads through Mono's web configuration, which fails without them.
        Dim domain As AppDomain = AppDomain.CurrentDomain
        File.Copy(domain.SetupInformation.ConfigurationFile, Path.Combine(domain.BaseDirectory, "web.config"), True)
        domain.SetData(".appPath", domain.BaseDirectory)
        domain.SetData(".appVPath", "/")
        domain.SetData(".:!MonoAspNetHostedApp!:.", "yes")
        Dim output As New StringWriter()
        Dim context As New HttpContext(New HttpRequest("", "http://localhost/", ""), New HttpResponse(output))
        Dim container As New HttpSessionStateContainer("test", New SessionStateItemCollection(), New HttpStaticObjectsCollection(),
                                                       20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False)
        SessionStateUtility.AddHttpSessionStateToContext(context, container)
        If year <> 0 Then context.Session("default_Year") = year
        HttpContext.Current = context
        Return output
    End Function

End Module
