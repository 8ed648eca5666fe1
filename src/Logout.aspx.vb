' Ends the current login: it drops the cached user entry and the session's user and cart IDs,
' expires the login cookie when the browser accepts cookies, and then sends the visitor to the
' site root kept in application state.
#Region " Imports "
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.UI.WebControls
Imports GarbeTor.StoreObjects
Imports GarbeTor.BusinessLayer
Imports GarbeTor.CallaRel
#End Region

Public Class logout
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

   
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Success As Boolean = True
        If Not (Session.Item("AuthenticatedUserID") Is Nothing) Then

            ' The cache key is built from the session's user ID, so this removal must run before
            ' that ID is cleared below.
            Cache.Remove("AuthenticatedUser" & Session.Item("AuthenticatedUserID"))
        End If
        Session.Item("AuthenticatedUserID") = Nothing
        Session.Item("cartID") = Nothing

        If Request.Browser.Cookies = Success Then
            Try
                Dim cookie As New HttpCookie("GarbeTor2", "")
                ' An empty cookie of the same name that expires now makes the browser discard its
                ' stored login cookie.
                cookie.Expires = Now
                Response.Cookies.Add(cookie)
            Catch ex As Exception
                BV2Store.LogEvent("Login Cookie Writer", "Logout Page - " & ex.Message)
            End Try
        End If
        Response.Clear()
        Response.Redirect(CType(Application.Item("SiteStandardRoot"), String))
    End Sub
End Class
