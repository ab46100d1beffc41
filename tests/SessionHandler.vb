Imports System.Web

''' <summary>
''' Plays, in the tests' own copy of the site, the part of the application that fills the session:
''' sets the session values named in the query string, then lists the session as name=value lines.
''' </summary>
Public Class SessionHandler
    Implements IHttpHandler, SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        For Each name As String In context.Request.QueryString
            context.Session(name) = context.Request.QueryString(name)
        Next
        For Each name As String In context.Session.Keys
            context.Response.Write(name & "=" & context.Session(name) & vbLf)
        Next
    End Sub

End Class
