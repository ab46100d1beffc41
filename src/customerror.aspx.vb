' On first load, adds shared CSS styling and routes by the ErrorCode message left in session,
' redirecting SQL client and connection failures to dedicated pages before clearing the stored
' error.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class error_customerror
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Page.IsPostBack = False Then

            litHead.Text = Environment.NewLine & Passwordstate.Common.ReturnCSSStyling()

            If Not Session("ErrorCode") Is Nothing Then

                ' Response.Redirect(url) ends the response, so these redirects leave the session
                ' error keys in place.
                If Session("ErrorCode").ToString.Contains("SQLNCLI11") Then
                    Response.Redirect("/help/sqlclient.aspx")
                End If

                ' Lower-casing first makes this match case-insensitively.
                If Session("ErrorCode").ToString.ToLower.Contains("establishing a connection to sql server") Then
                    Response.Redirect("/error/dbconnectivityerror.aspx")
                End If

                'Format the error message
                Dim displayMessage As String = Session("ErrorCode") & ", StackTrace = " & Session("stacktrace")

                ' Unless SQL Server is reported missing, an empty UserID or PaneWidth redirects to
                ' the session-end page.
                If InStr(Session("ErrorCode").ToString, "SQL Server does not exist or access denied") = 0 AndAlso (Session("UserID") = "" Or Session("PaneWidth") = "") Then Response.Redirect("/sessionendprep.aspx")

                'resetting session variables
                Session.Remove("ErrorCode")
                Session.Remove("stacktrace")

                Server.ClearError()

            End If

        End If

    End Sub

End Class
