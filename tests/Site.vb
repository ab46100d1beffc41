Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Starts a copy of the site with start.sh, on ports of its own, with SessionHandler registered at
''' /test/session.ashx, and stops it when the tests are done.
''' </summary>
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' Handle of the bash process running start.sh; Dispose stops the server by sending its id to
    ''' kill.
    ''' </summary>
    Private ReadOnly server As Process
    ''' <summary>
    ''' A new GUID per instance gives each run a folder of its own, and Dispose deletes it with
    ''' everything in it.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "site-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Address As Uri

    Public Sub New()
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the test binaries to the first folder holding start.sh; TrimEnd drops a
        ' trailing slash, which would otherwise make GetDirectoryName return the same folder
        ' instead of its parent.
        Do Until File.Exists(Path.Combine(root, "start.sh"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        FileIO.FileSystem.CopyDirectory(Path.Combine(root, "src"), folder)
        ' Copied as Tests.dll so that the assembly name ", Tests" in the handler entry below
        ' resolves.
        File.Copy(GetType(SessionHandler).Assembly.Location, Path.Combine(folder, "bin", "Tests.dll"))
        Dim config As String = Path.Combine(folder, "web.config")
        ' The entry is inserted just before the closing httpHandlers tag; if web.config has no
        ' such tag, Replace leaves it unchanged and the polling below ends in the timeout.
        File.WriteAllText(config, File.ReadAllText(config).Replace("</httpHandlers>",
            "<add verb=""*"" path=""/test/session.ashx"" type=""" & GetType(SessionHandler).FullName & ", Tests"" /></httpHandlers>"))

        Dim port As Integer = FreePort()
        Address = New Uri("http://127.0.0.1:" & port & "/")
        Dim start As New ProcessStartInfo("bash", "start.sh") With {.WorkingDirectory = root, .UseShellExecute = False}
        start.EnvironmentVariables("SITE") = folder
        start.EnvironmentVariables("PORT") = port.ToString()
        ' FastCGI gets a second port, chosen separately from the HTTP port.
        start.EnvironmentVariables("FASTCGI_PORT") = FreePort().ToString()
        server = Process.Start(start)

        Using client As New HttpClient()
            ' Polls up to 120 times, 500 ms apart, about a minute in all; a refused connection
            ' surfaces from Result as an AggregateException and is ignored, and a non-success
            ' status also leads to another try.
            For attempt As Integer = 1 To 120
                Try
                    If client.GetAsync(New Uri(Address, "test/session.ashx")).Result.IsSuccessStatusCode Then Return
                Catch ex As AggregateException
                End Try
                Thread.Sleep(500)
            Next
        End Using
        ' A constructor that throws hands back no object for the caller to dispose, so the process
        ' and folder are cleaned up here.
        Dispose()
        Throw New TimeoutException("The site did not answer at " & Address.ToString())
    End Sub

    Private Shared Function FreePort() As Integer
        ' Port 0 lets the operating system pick a free port; the listener is stopped at once so
        ' the server can bind that port.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    ''' <summary>A client of its own session, which does not follow redirects.</summary>
    Public Function NewClient() As HttpClient
        ' Each client has its own CookieContainer and so its own session cookie; redirects are not
        ' followed so tests can read the 302 and its Location.
        Dim handler As New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer()}
        Return New HttpClient(handler) With {.BaseAddress = Address}
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Waits first for kill to finish sending TERM, then for the server to exit, and only then
        ' deletes its folder.
        Process.Start("kill", "-TERM " & server.Id).WaitForExit()
        server.WaitForExit()
        Directory.Delete(folder, True)
    End Sub

End Class
