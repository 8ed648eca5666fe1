''' <summary>
''' Shows and saves the site's SSL flag and its standard and secure root URLs, which are held in
''' Application state. On first load the form is filled from Application; on save each value goes
''' through ApplicationSettings.UpdateSetting, with roots given a trailing slash. After saving,
''' CheckoutRoot in Application is set to the secure or standard root depending on the UseSSL value
''' in Application. Any failed update throws, and the message is shown in lblError.
''' </summary>
Public Class configuration_security
    Inherits System.Web.UI.Page

    Protected WithEvents inSiteStandardRoot As System.Web.UI.WebControls.TextBox
    Protected WithEvents inSiteSecureRoot As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkSSL As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblResponse As System.Web.UI.WebControls.Label
    Protected WithEvents btnCancel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents FirstFocus1 As MetaBuilders.WebControls.FirstFocus
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents DefaultButtons1 As MetaBuilders.WebControls.DefaultButtons
    Protected WithEvents btnSave As System.Web.UI.WebControls.ImageButton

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
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(1)
        ' Both access checks run on every request, before settings are read or saved.
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(6000)
        If Not Page.IsPostBack Then
            Try
                ' The checkbox is only set when the stored flag is exactly "1"; any other value
                ' leaves it unchecked.
                If Me.Application.Item("UseSSL") = "1" Then chkSSL.Checked = True

                inSiteStandardRoot.Text = Me.Application.Item("SiteStandardRoot")
                inSiteSecureRoot.Text = Me.Application.Item("SiteSecureRoot")
            Catch exp As Exception
                lblError.Text = exp.Message & " " & exp.Source
            End Try
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        Response.Redirect("configuration.aspx", True)
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
        Dim myTest As Boolean = True
        ' Clearing both labels first means only the outcome of this save is shown.
        lblError.Text = ""
        lblResponse.Text = ""

        Try
            Dim tmpStr As String = ""

            Dim myApp As New GarbeTor.Application.ApplicationSettings

            'Work on storing the UseSSL Flag
            If chkSSL.Checked = myTest Then
                ' UpdateSetting returning False becomes an exception, so the Catch below shows it;
                ' settings saved before the failure are not undone.
                If myApp.UpdateSetting("UseSSL", "1") = False Then
                    Throw New System.ArgumentException("Couldn't Update Settings!")
                End If
            Else
                If myApp.UpdateSetting("UseSSL", "0") = False Then
                    Throw New System.ArgumentException("Couldn't Update Settings!")
                End If
            End If

            'SiteStandardRoot
            tmpStr = inSiteStandardRoot.Text.Trim
            If tmpStr.Length > 0 Then
                ' Ensures a trailing slash, so "/shop" is saved as "/shop/"; an empty box is saved
                ' as an empty string.
                If Not tmpStr.Substring(tmpStr.Length - 1) = "/" Then  ' --Add it if it isn't there
                    tmpStr &= "/"
                End If
            End If

            ' The standard root is only saved after the UseSSL update has succeeded.
            If myApp.UpdateSetting("SiteStandardRoot", tmpStr) = False Then
                Throw New System.ArgumentException("Couldn't Update Settings!")
            End If

            'SiteSecureRoot
            tmpStr = inSiteSecureRoot.Text.Trim
            If tmpStr.Length > 0 Then
                If Not tmpStr.Substring(tmpStr.Length - 1) = "/" Then  ' --Add it if it isn't there
                    tmpStr &= "/"
                End If
            End If

            If myApp.UpdateSetting("SiteSecureRoot", tmpStr) = False Then
                Throw New System.ArgumentException("Couldn't Update Settings!")
            End If

            'Make sure CheckoutRoot is set in proper context
            Dim cr As String = ""
            ' Reads Application state rather than the form, so CheckoutRoot follows the new values
            ' only if UpdateSetting has already refreshed Application.
            If Me.Application.Item("UseSSL") = "1" Then
                cr = Me.Application.Item("SiteSecureRoot")
            Else
                cr = Me.Application.Item("SiteStandardRoot")
            End If
            ' The Nothing and length checks stop Substring from failing on a missing or empty
            ' root.
            If Not cr Is Nothing AndAlso cr.Length > 0 AndAlso Not cr.Substring(cr.Length - 1) = "/" Then  ' --Add it if it isn't there
                cr &= "/"
            End If
            ' Application state is shared by every session, so this takes effect site-wide at
            ' once.
            Me.Application.Item("CheckoutRoot") = cr

            'Bingo, Done
            lblResponse.Text = "Changes Saved"
            myApp = Nothing
        Catch exp As Exception
            ' Any earlier update that succeeded stays saved even though an error is shown.
            lblError.Text = exp.Message & exp.Source
        End Try
    End Sub

End Class
