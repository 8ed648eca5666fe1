Imports GarbeTor.InputValidator
Imports System.Web.Mail


Public MustInherit Class Footer
    Inherits System.Web.UI.UserControl
	
    Sub Page_Init(Sender As Object, E As EventArgs)
        'Put user code to initialize the page here
    End Sub
    

    Protected WithEvents lblCopyright As System.Web.UI.WebControls.Label
    
End Class
