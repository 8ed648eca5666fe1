#Region " Imports "
Imports System
Imports System.Web.UI
Imports System.Web.UI.webcontrols
Imports System.Data.SqlClient
Imports GarbeTor.CallaRel
Imports GarbeTor.Application
#End Region
Public Class configuration_contact
    Inherits Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

#Region " Data Layer "

#End Region

#Region " Page Layer "
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Sub Page_Load(Sender As Object, E As EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        SecurityChecker.CheckThisPage(1)
        SecurityChecker.CheckThisPage(5000)

        ' Filling only on the first request means posted edits are not overwritten by application
        ' values before the save handler reads the boxes.
        If Not Page.IsPostBack Then
            Try
                'Put setup before first page displays here
                inStoreName.Text = CStr(Application.Item("SiteName"))
                inCopyright.Text = CStr(Application.Item("Copyright"))
                inAddress1.Text = CStr(Application.Item("ContactAddress1"))
                inAddress2.Text = CStr(Application.Item("ContactAddress2"))
                inCity.Text = CStr(Application.Item("ContactCity"))
                inState.Text = CStr(Application.Item("ContactState"))
                inZip.Text = CStr(Application.Item("ContactZip"))
                inPhone.Text = CStr(Application.Item("ContactPhone"))
                inFax.Text = CStr(Application.Item("ContactFax"))
                inEmail.Text = cstr(Application.Item("ContactEmail"))
            Catch exc As Exception
                ' If an entry fails to load, its message and source are shown, and the boxes after
                ' it in the list keep whatever text they had.
                lblError.Text = exc.Message & " " & exc.Source
            End Try
        End If
    End Sub

    Public Sub btnCancel_OnClick(Sender as Object, E as ImageClickEventArgs)
        Page.SmartNavigation = False

        ' Response.Redirect ends the current response, so no code after this call runs.
        Response.Redirect("content.aspx")
    End Sub

    Public Sub btnSave_OnClick(Sender as Object, E as ImageClickEventArgs)
        Dim s As String
        Dim settingsManager As ApplicationSettings
        ' When any validator on the page fails, nothing is written and neither label changes.
        If Page.IsValid() Then
            Try
                settingsManager = New ApplicationSettings

                s = inStoreName.Text
                ' Every update follows this pattern. For example, if ContactCity returns False,
                ' the fields from SiteName through ContactAddress2 are already updated, and
                ' ContactState onward are skipped.
                If (Not settingsManager.UpdateSetting("SiteName", s)) Then
                    Throw (New ArgumentException("Couldn't Update Setting!"))
                End If
                s = inCopyright.Text
                If (Not settingsManager.UpdateSetting("Copyright", s)) Then
                    Throw (New ArgumentException("Couldn't Update Setting!"))
                End If
                s = inAddress1.Text
                If (Not settingsManager.UpdateSetting("ContactAddress1", s)) Then
                    Throw (New ArgumentException("Couldn't Update Setting!"))
                End If
                s = inAddress2.Text
                If (Not settingsManager.UpdateSetting("ContactAddress2", s)) Then
                    Throw (New ArgumentException("Couldn't Update Setting!"))
                End If
                s = inCity.Text
                If (Not settingsManager.UpdateSetting("ContactCity", s)) Then
                    Throw (New ArgumentException("Couldn't Update Setting!"))
                End If
                s = inState.Text
                If (Not settingsManager.UpdateSetting("ContactState", s)) Then
                    Throw (New ArgumentException("Couldn't Update Setting!"))
                End If
                s = inZip.Text
                If (Not settingsManager.UpdateSetting("ContactZip", s)) Then
                    Throw (New ArgumentException("Couldn't Update Setting!"))
                End If
                s = inPhone.Text
                If (Not settingsManager.UpdateSetting("ContactPhone", s)) Then
                    Throw (New ArgumentException("Couldn't Update Setting!"))
                End If
                s = inFax.Text
                If (Not settingsManager.UpdateSetting("ContactFax", s)) Then
                    Throw (New ArgumentException("Couldn't Update Setting!"))
                End If
                s = inEmail.Text
                If (Not settingsManager.UpdateSetting("ContactEmail", s)) Then
                    Throw (New ArgumentException("Couldn't Update Setting!"))
                End If

                lblResponse.Text = "Changes Saved"
                ' Clearing lblError here means a failure message from an earlier save does not
                ' stay on screen after a later save succeeds.
                lblError.Text = ""
                settingsManager = Nothing
            Catch exc As Exception
                ' Message and Source are joined without a separator, while the load path puts a
                ' space between them.
                lblError.Text = exc.Message & exc.Source
            End Try
        End If
    End Sub

#End Region


End Class
