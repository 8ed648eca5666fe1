#Region " Imports "
Imports System
Imports System.Web.UI
Imports GarbeTor.CallaRel
#End Region

Public Class configuration
    Inherits Page


#Region " Data Layer "

#End Region

#Region " Page Layer "
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        SecurityChecker.CheckThisPage(1)
        ' Both checks run on every request, postbacks included. This page has no other logic.
        SecurityChecker.CheckThisPage(6000)
    End Sub
#End Region

End Class
