Imports System.Data.SqlClient

Namespace BusinessLayer
  Public Class BVFiles

    ''' <summary>
    ''' Each BVFiles instance creates its own DataProvider, and every method here forwards to it.
    ''' </summary>
    Private _DataProvider As New GarbeTor.DataLayer.DataProvider

    Public Function GetDownloadsForProduct(ByVal productID As Integer) As DataTable
      Return _DataProvider.Files_GetDownloadsForProduct(productID)
    End Function

    ''' <summary>
    ''' Parameters are untyped, so CInt and CStr convert them on the call below; a non-numeric
    ''' product ID, minutes or count throws InvalidCastException there.
    ''' </summary>
    Public Function AddNewFileDownload(ByVal productID, ByVal availableminutes, ByVal maxdownloads, ByVal filename, ByVal title) As Boolean
      ' A fresh GUID string becomes the new download's key.
      Dim newKey As String = System.Guid.NewGuid.ToString

      Return _DataProvider.Files_AddNewFileDownload(CInt(productID), newKey, CInt(availableminutes), CInt(maxdownloads), CStr(filename), CStr(title))
    End Function

    Public Function DeleteFileDownload(ByVal fileID As String, ByVal ProductID As Integer)
      Dim filename As String = ""
      ' The name is read while the record still exists, because it is needed to build the path of
      ' the companion file deleted below.
      filename = _DataProvider.Files_GetFileName(fileID)

      Dim configFileName As String
      Dim appDir As String = System.Web.HttpContext.Current.Request.PhysicalApplicationPath
      ' For product 12 and file name manual.pdf this is the application folder plus
      ' files\12_manual.pdf.config; a missing file is skipped without error.
      configFileName = appDir & "\files\" & ProductID & "_" & filename & ".config"
      If System.IO.File.Exists(configFileName) Then
        System.IO.File.Delete(configFileName)
      End If

      _DataProvider.Files_DeleteFile(fileID)
    End Function

    Public Function GetFileName(ByVal fileID As String) As String
      Return _DataProvider.Files_GetFileName(fileID)
    End Function

    ' downloads
    Public Function CreateDownloadKey(ByVal downloadKey As String, ByVal fileID As String) As Boolean
      ' Passes 0 and the current local time along with the key and file ID.
      Return _DataProvider.Files_CreateDownloadKey(downloadKey, fileID, 0, Now())
    End Function

    Public Function GetFilesForDownloadKey(ByVal downloadKey As String) As DataTable
      Return _DataProvider.Files_GetDownloadsForDownloadKey(downloadKey)
    End Function

    Public Function RecordDownload(ByVal downloadKey As String, ByVal fileID As String) As Boolean
      Return _DataProvider.Files_RecordDownload(downloadKey, fileID)
    End Function

  End Class
End Namespace
