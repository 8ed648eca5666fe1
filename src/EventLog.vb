Imports Microsoft.VisualBasic

''' <summary>
''' Shared wrappers that each create a fresh DataProvider and return its result, so events are
''' stored through the data layer rather than the Windows event log.
''' </summary>
Public Class EventLog

  Public Shared Function LogEvent(ByVal timestamp As DateTime, ByVal source As String, ByVal message As String) As Boolean
    Dim dp As New GarbeTor.DataLayer.DataProvider
    ' Every call in BVUsers and SecurityChecker passes DateTime.Now as the timestamp.
    Return dp.LogEvent(timestamp, source, message)
  End Function

  Public Shared Function GetEvents() As DataTable
    Dim dp As New GarbeTor.DataLayer.DataProvider
    Return dp.GetEvents
  End Function

  Public Shared Function DeleteEvent(ByVal eventID As String) As Boolean
    Dim dp As New GarbeTor.DataLayer.DataProvider
    Return dp.DeleteEvent(eventID)
  End Function

  Public Shared Function ClearAllEvents() As Boolean
    Dim dp As New GarbeTor.DataLayer.DataProvider
    Return dp.ClearAllEvents()
  End Function

End Class
