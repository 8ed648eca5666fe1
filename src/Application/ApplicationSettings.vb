Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.IO
Imports System.Xml

Namespace Application
  ''' <summary>
  ''' Keeps the store's settings in a flat XML file under the web application's physical folder and
  ''' copies each element into HttpContext Application state, so every method here needs a live HTTP
  ''' request; the file name is relative to that folder and can be changed before Load or
  ''' UpdateSetting is called.
  ''' </summary>
  Public Class ApplicationSettings
    ''' <summary>
    ''' Used when the parameterless constructor is chosen; it is joined to the application path on
    ''' every read and write.
    ''' </summary>
    Private _configFileName As String = "GarbeTor.config"

    ' *********************************************************************************************************************
    ' *	Constructor
    ' *********************************************************************************************************************
    Public Sub New()
    End Sub

    ' *********************************************************************************************************************
    ' *	Constructor
    ' *********************************************************************************************************************
    Public Sub New(ByVal configFile As String)
      _configFileName = configFile
    End Sub

    ' *********************************************************************************************************************
    ' *	ConfigFileName
    ' *********************************************************************************************************************
    Public Property ConfigFileName() As String
      Get
        Return _configFileName
      End Get
      Set(ByVal Value As String)
        _configFileName = Value
      End Set
    End Property

    ' *********************************************************************************************************************
    ' *	Load()
    ' Loads application settings.
    ' Returns TRUE if successful
    ' *********************************************************************************************************************
    Public Function Load() As Boolean
      ' Holds True, the value LoadSettingsFromXML returns when it finishes. loadSucceeded turns
      ' False only if that call returns something else, and since it either returns True or
      ' throws, a failed load reaches the caller as the exception below rather than as False.
      Dim update_XML_Values_Fail As Boolean = True
      Dim loadSucceeded As Boolean = True
      Try
        If Not LoadSettingsFromXML() = update_XML_Values_Fail Then
          loadSucceeded = False
        End If
      Catch ex As Exception
        ' Any exception from reading the file is replaced by a new ArgumentException whose text
        ' carries the file name and the original message; the original exception object is not
        ' attached.
        Throw New System.ArgumentException("BV Commerce 2", "BV Commerce was unable to load application settings from " & _configFileName & ". Make sure that the ASPNET account has read permissions to the file. " & ex.Message)
      End Try

      ' Runs after loading because it reads UseSSL and both root settings from Application state.
      ' The stored values are strings, so this late-bound comparison converts the text: "1" makes
      ' SiteSecureRoot the CheckoutRoot, while any other number or a missing UseSSL gives the
      ' standard root.
      If System.Web.HttpContext.Current.Application.Item("UseSSL") = 1 Then
        System.Web.HttpContext.Current.Application.Item("CheckoutRoot") = System.Web.HttpContext.Current.Application.Item("SiteSecureRoot")
      Else
        System.Web.HttpContext.Current.Application.Item("CheckoutRoot") = System.Web.HttpContext.Current.Application.Item("SiteStandardRoot")
      End If

      Return loadSucceeded
    End Function

    Public Function UpdateSetting(ByVal name As String, ByVal content As String) As Boolean
      Dim update_XML_Values_Success As Boolean = True
      Dim updateSucceeded As Boolean = True

      Try
        ' updateSucceeded stays True unless UpdateSettingToXML returns something other than True;
        ' that function returns True or throws, so failures surface through the catch below.
        If Not UpdateSettingToXML(name, content) = update_XML_Values_Success Then
          updateSucceeded = False
        End If
      Catch ex As Exception
        ' Written to the ASP.NET trace before rethrowing, so the message is visible there even if
        ' a caller swallows the exception.
        System.Web.HttpContext.Current.Trace.Write("Unable to update application setting " & name & ": " & ex.Message)
        Throw New System.ArgumentException("BV Commerce", ex.Message)
      End Try

      Return updateSucceeded
    End Function

    ' *********************************************************************************************************************
    ' *	LoadSettingsFromXML()
    ' *********************************************************************************************************************
    Private Function LoadSettingsFromXML() As Boolean
      Dim xmlReader As XmlTextReader
      Dim load_Values_From_XML_Success As Boolean = True
      Dim fileName As String = System.Web.HttpContext.Current.Request.PhysicalApplicationPath
      fileName = fileName & "\" & _configFileName

      Try
        If System.IO.File.Exists(fileName) Then
          xmlReader = New XmlTextReader(fileName)
          ' With no resolver the reader does not fetch any external DTD or entity the file refers
          ' to.
          xmlReader.XmlResolver = Nothing
          ' The first Read consumes the document's opening node without storing it; a file with no
          ' nodes at all ends here and is reported as having no settings.
          If xmlReader.Read() Then
            While xmlReader.Read()
              ' Every element reached is stored under its tag name, so the file is treated as a
              ' flat list of name/value pairs whatever its nesting, and a tag name that appears
              ' twice keeps only its last value.
              If xmlReader.NodeType = XmlNodeType.Element Then
                Dim tempValue As String
                Dim tempName As String = xmlReader.Name
                ' ReadString returns the element's text up to the next markup, e.g.
                ' <UseSSL>1</UseSSL> stores the string "1" under UseSSL.
                tempValue = xmlReader.ReadString()
                ' An underscore marks an empty setting in the file; UpdateSettingToXML writes it
                ' for blank values so the element keeps a text child, and here it becomes an empty
                ' string again.
                If tempValue = "_" Then tempValue = ""
                System.Web.HttpContext.Current.Application.Item(tempName) = tempValue
                tempValue = Nothing
                tempName = Nothing
              End If
            End While
          Else
            Throw New System.ArgumentException("No application settings could be found in " & ConfigFileName & "!")
          End If
        Else
          Throw New System.ArgumentException("Missing " & ConfigFileName & "!")
        End If
      Catch ex As Exception
        ' The missing-file and no-settings exceptions above are also caught here and rewrapped, so
        ' callers see them behind the "Error while loading settings from" prefix.
        Throw New System.ArgumentException("Error while loading settings from " & ConfigFileName & ": " & ex.Message)
      Finally
        ' Closes the reader on every path; xmlReader is still Nothing when the file did not exist.
        If Not xmlReader Is Nothing Then xmlReader.Close()
      End Try

      xmlReader = Nothing
      Return load_Values_From_XML_Success
    End Function

    ' *********************************************************************************************************************
    ' *	UpdateSettingToXML()
    ' *********************************************************************************************************************
    Private Function UpdateSettingToXML(ByVal name As String, ByVal content As String) As Boolean
      Dim updateSucceeded As Boolean = True
      ' Trimming keeps leading and trailing spaces out of the file; a Nothing content throws here,
      ' outside the Try, and goes straight to UpdateSetting's handler.
      content = content.Trim()
      ' Blank content becomes the "_" placeholder, e.g. UpdateSetting("MailServer", "   ") writes
      ' "_" to the file while Application state receives an empty string.
      If content.Length < 1 Then content = "_"
      Dim doc As New Xml.XmlDataDocument
      Try
        doc.XmlResolver = Nothing
        doc.Load(System.Web.HttpContext.Current.Request.PhysicalApplicationPath & "/" & ConfigFileName)
        ' Only elements directly under /GarbeTor/Config can be updated; the name is inserted into
        ' the XPath as given.
        Dim docItem As XmlNode = doc.SelectSingleNode("/GarbeTor/Config/" & name)
        If Not docItem Is Nothing Then
          ' Overwrites the element's first child, which must be its text node; an element with no
          ' child makes this line throw, and that is caught and rewrapped below.
          docItem.FirstChild.Value = content
        Else
          Throw New System.ArgumentException("Couldn't Find Node Named " & name)
        End If
        ' The whole document is saved before Application state is touched, so state changes only
        ' after the file write succeeds.
        doc.Save(System.Web.HttpContext.Current.Request.PhysicalApplicationPath & "/" & ConfigFileName)
        If content = "_" Then content = ""
        System.Web.HttpContext.Current.Application.Item(name) = content
      Catch ex As Exception
        Throw New System.ArgumentException("Couldn't update application setting to " & ConfigFileName & " " & ex.Message)
      End Try
      doc = Nothing
      Return updateSucceeded
    End Function

    ' *********************************************************************************************************************
    ' *	ToDataTable()
    ' *********************************************************************************************************************
    Public Function ToDataTable() As DataTable
      Dim xmlReader As XmlTextReader
      Dim dt As New DataTable
      Dim settingRow As DataRow

      ' Two string columns, one row per element in file order.
      dt.Columns.Add("Name", Type.GetType("System.String"))
      dt.Columns.Add("Value", Type.GetType("System.String"))
      Dim fileName As String = System.Web.HttpContext.Current.Request.PhysicalApplicationPath
      fileName = fileName & "\" & _configFileName

      Try
        If System.IO.File.Exists(fileName) Then
          xmlReader = New XmlTextReader(fileName)
          xmlReader.XmlResolver = Nothing
          If xmlReader.Read() Then
            While xmlReader.Read()
              If xmlReader.NodeType = XmlNodeType.Element Then
                settingRow = dt.NewRow
                settingRow("Name") = xmlReader.Name
                settingRow("Value") = xmlReader.ReadString()
                ' Same "_" to empty-string translation as LoadSettingsFromXML, so the table
                ' matches what Application state holds.
                If settingRow("Value") = "_" Then settingRow("Value") = ""
                dt.Rows.Add(settingRow)
                settingRow = Nothing
              End If
            End While
          Else
            ' Unlike LoadSettingsFromXML, problems only become trace warnings, so the caller gets
            ' an empty or partly filled table instead of an exception.
            System.Web.HttpContext.Current.Trace.Warn("No application settings could be found in " & ConfigFileName & "!")
          End If
        Else
          System.Web.HttpContext.Current.Trace.Warn("Missing " & ConfigFileName & "!")
        End If
      Catch ex As Exception
        System.Web.HttpContext.Current.Trace.Warn("Error while loading settings from " & ConfigFileName & ": " & ex.Message)
      Finally
        If Not xmlReader Is Nothing Then xmlReader.Close()
      End Try

      xmlReader = Nothing
      Return dt
    End Function
  End Class
End Namespace
