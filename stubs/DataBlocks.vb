' Stands in for the outside library BVSoftware.DataBlocks (a thin ADO.NET helper for SQL Server and Access).
' Runs on MariaDB through MySqlConnector. The given SQL Server SQL stays as the callers wrote it; what MariaDB
' does not take is rewritten here: TOP n -> LIMIT n, statements run together without ";" are split and run in
' order on one connection, DELETE t WHERE -> DELETE FROM t WHERE, date strings in the current culture -> ISO.

Namespace BVSoftware.DataBlocks

    Public Class DataRequest
        Private _command As String = ""
        Private _commandType As CommandType = CommandType.Text
        Private _transactional As Boolean = False
        Private ReadOnly _parameters As New List(Of KeyValuePair(Of String, Object))

        Public Property Command() As String
            Get
                Return _command
            End Get
            Set(ByVal value As String)
                _command = value
            End Set
        End Property

        Public Property CommandType() As CommandType
            Get
                Return _commandType
            End Get
            Set(ByVal value As CommandType)
                _commandType = value
            End Set
        End Property

        Public Property Transactional() As Boolean
            Get
                Return _transactional
            End Get
            Set(ByVal value As Boolean)
                _transactional = value
            End Set
        End Property

        Public ReadOnly Property Parameters() As List(Of KeyValuePair(Of String, Object))
            Get
                Return _parameters
            End Get
        End Property

        Public Sub AddParameter(ByVal name As String, ByVal value As Object)
            _parameters.Add(New KeyValuePair(Of String, Object)(name, value))
        End Sub
    End Class

    Public Interface IDataHelper
        Property ConnectionString() As String
        Function ExecuteDataSet(ByVal request As DataRequest) As DataSet
        Function ExecuteNonQuery(ByVal request As DataRequest) As Integer
        Function ExecuteReader(ByVal request As DataRequest) As IDataReader
        Function TestConnectionString(ByVal connectionString As String) As Boolean
    End Interface

    Public Class SQLDataHelper
        Implements IDataHelper

        Private Const SessionMode As String = "SET SESSION sql_mode='MSSQL,STRICT_TRANS_TABLES,NO_ZERO_DATE'"

        Private _connectionString As String = ""

        Public Property ConnectionString() As String Implements IDataHelper.ConnectionString
            Get
                Return _connectionString
            End Get
            Set(ByVal value As String)
                _connectionString = value
            End Set
        End Property

        Public Function ExecuteDataSet(ByVal request As DataRequest) As DataSet Implements IDataHelper.ExecuteDataSet
            Dim ds As New DataSet
            Dim last As DataTable = Run(request, Nothing)
            If Not last Is Nothing Then ds.Tables.Add(last)
            Return ds
        End Function

        Public Function ExecuteNonQuery(ByVal request As DataRequest) As Integer Implements IDataHelper.ExecuteNonQuery
            Dim affected As Integer = -1
            Run(request, affected)
            Return affected
        End Function

        ' The reader holds no connection: the last result is loaded into a DataTable first.
        Public Function ExecuteReader(ByVal request As DataRequest) As IDataReader Implements IDataHelper.ExecuteReader
            Dim last As DataTable = Run(request, Nothing)
            If last Is Nothing Then last = New DataTable
            Return last.CreateDataReader()
        End Function

        Public Function TestConnectionString(ByVal connectionString As String) As Boolean Implements IDataHelper.TestConnectionString
            Try
                Using conn As New MySqlConnection(connectionString)
                    conn.Open()
                End Using
                Return True
            Catch
                Return False
            End Try
        End Function

        ' Runs each statement of the request in order on one connection. Returns the last result set (or
        ' Nothing); affected gets the sum of the rows the statements affected (-1 when none reports any).
        Private Function Run(ByVal request As DataRequest, ByRef affected As Integer) As DataTable
            Dim last As DataTable = Nothing
            affected = -1
            Using conn As New MySqlConnection(_connectionString)
                conn.Open()
                Using modeCmd As New MySqlCommand(SessionMode, conn)
                    modeCmd.ExecuteNonQuery()
                End Using
                For Each statement As String In SplitStatements(request.Command)
                    Using cmd As New MySqlCommand(RewriteStatement(statement), conn)
                        AddParameters(cmd, request)
                        Using rdr As MySqlDataReader = cmd.ExecuteReader()
                            Do
                                If rdr.FieldCount > 0 Then last = ReadTable(rdr)
                            Loop While rdr.NextResult()
                            rdr.Close()
                            If rdr.RecordsAffected >= 0 Then
                                If affected < 0 Then affected = 0
                                affected += rdr.RecordsAffected
                            End If
                        End Using
                    End Using
                Next
            End Using
            Return last
        End Function

        ' Splits "INSERT ... SELECT @@IDENTITY as NewID" and "Delete ... INSERT INTO ..." into their statements.
        Public Shared Function SplitStatements(ByVal sql As String) As String()
            Dim parts As String() = Regex.Split(sql, "(?<=\S)\s+(?=(?:SELECT\s+@@IDENTITY|INSERT\s+INTO)\b)", RegexOptions.IgnoreCase)
            Return parts
        End Function

        ' TOP n -> LIMIT n at the end; DELETE t WHERE -> DELETE FROM t WHERE.
        Public Shared Function RewriteStatement(ByVal sql As String) As String
            Dim result As String = sql
            Dim m As Match = Regex.Match(result, "^(\s*SELECT\s+)TOP\s+([+-]?\d+)\s+", RegexOptions.IgnoreCase)
            If m.Success Then
                Dim n As Integer = Integer.Parse(m.Groups(2).Value, CultureInfo.InvariantCulture)
                result = m.Groups(1).Value & result.Substring(m.Length)
                result = result.TrimEnd() & " LIMIT " & n.ToString(CultureInfo.InvariantCulture)
            End If
            result = Regex.Replace(result, "^(\s*DELETE)\s+(?!FROM\b)([\w\[\]\.]+\s+WHERE\b)", "$1 FROM $2", RegexOptions.IgnoreCase)
            Return result
        End Function

        ' Binds by name, case-insensitively: only the names the statement uses, each once (a name used twice
        ' in the SQL binds both places). A later value for the same name replaces an earlier one.
        Private Shared Sub AddParameters(ByVal cmd As MySqlCommand, ByVal request As DataRequest)
            Dim used As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each m As Match In Regex.Matches(cmd.CommandText, "(?<!@)@(\w+)")
                If Not used.ContainsKey(m.Groups(1).Value) Then used.Add(m.Groups(1).Value, m.Groups(1).Value)
            Next
            Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            Dim order As New List(Of String)
            For Each p As KeyValuePair(Of String, Object) In request.Parameters
                Dim name As String = p.Key.TrimStart("@"c, "?"c)
                If used.ContainsKey(name) Then
                    If Not values.ContainsKey(name) Then order.Add(used(name))
                    values(name) = p.Value
                End If
            Next
            For Each name As String In order
                cmd.Parameters.AddWithValue("@" & name, ConvertValue(values(name)))
            Next
        End Sub

        ' A String written exactly in the current culture's short-date or general date/time pattern (or the
        ' short date followed by " HH:mm:ss") is sent as ISO yyyy-MM-dd HH:mm:ss, as SQL Server would read it.
        Public Shared Function ConvertValue(ByVal value As Object) As Object
            If value Is Nothing Then Return DBNull.Value
            If TypeOf value Is String Then
                Dim s As String = CStr(value)
                Dim culture As CultureInfo = CultureInfo.CurrentCulture
                Dim formats As String() = {"d", "G", culture.DateTimeFormat.ShortDatePattern & " HH:mm:ss"}
                Dim d As DateTime
                If s.Length >= 6 AndAlso DateTime.TryParseExact(s, formats, culture, DateTimeStyles.None, d) Then
                    Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
                End If
            End If
            Return value
        End Function

        ' Copies one result into a DataTable with no keys or constraints (duplicate names get 1, 2, ...).
        Private Shared Function ReadTable(ByVal rdr As IDataReader) As DataTable
            Dim table As New DataTable
            For i As Integer = 0 To rdr.FieldCount - 1
                Dim name As String = rdr.GetName(i)
                Dim unique As String = name
                Dim k As Integer = 1
                While table.Columns.Contains(unique)
                    unique = name & k.ToString(CultureInfo.InvariantCulture)
                    k += 1
                End While
                table.Columns.Add(unique, rdr.GetFieldType(i))
            Next
            Dim row(rdr.FieldCount - 1) As Object
            table.BeginLoadData()
            While rdr.Read()
                rdr.GetValues(row)
                table.Rows.Add(row)
            End While
            table.EndLoadData()
            table.AcceptChanges() ' rows come back Unchanged, as DataAdapter.Fill leaves them
            Return table
        End Function
    End Class

    ' The Access engine can't be had: the OleDb helper hands on to the same MariaDB engine.
    Public Class OleDBDataHelper
        Inherits SQLDataHelper
    End Class

End Namespace
