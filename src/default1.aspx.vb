''' <summary>
''' The back office's home page (admin/default.aspx), where the admin login sends a signed-in user: only users with
''' the admin area's own permission see its menu.
''' </summary>
Public Class _default1
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(1)
    End Sub

End Class
