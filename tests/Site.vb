Imports System.Data.Entity
Imports System.IO
Imports System.Web
Imports System.Web.Hosting

''' <summary>
''' Plays the web host's part: the site's Entity Framework configuration, registered once, and an
''' HttpContext for a request over a site folder, on the calling thread.
''' </summary>
Public Module Site
    Sub New()
        DbConfiguration.SetConfiguration(New SqlCeConfiguration)
    End Sub

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "LiveSupportSite")

    Public Sub Open()
        Directory.CreateDirectory(Path.Combine(Folder, "App_Data"))
        AppDomain.CurrentDomain.SetData(".appPath", Folder)
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        HttpContext.Current = New HttpContext(New SimpleWorkerRequest("", "", New StringWriter()))
    End Sub
End Module
