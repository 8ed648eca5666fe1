Namespace Application
	Public Class Version
    Public Shared Function GetApplicationName() As String
      ' Name of the assembly containing this code, not of the calling page.
      Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Name
    End Function
    Public Shared Function GetVersionNumber() As String
      ' Version.ToString joins every defined component with dots.
      Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
    End Function
  End Class
  Public Class Lite
    Public Shared Function isLiteVersion() As Boolean
      ' Constant; no setting or attribute is read.
      Return True
    End Function
	End Class
End Namespace
