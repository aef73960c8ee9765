' Stand-in for the Jet OLE DB provider and ADO, which can't be had here: the members of
' System.Data.OleDb and of ADODB.Connection/Recordset that mymovies calls, handing the work to
' SQLite through Mono.Data.Sqlite. Only the Jet SQL the program sends is translated. Results are
' read in full at execute time, so an open reader holds no lock while another connection writes.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb

    Public Class OleDbConnection
        Private ReadOnly strFile As String
        Friend objSqlite As SqliteConnection

        Public Sub New(ByVal strConnection As String)
            ' Only the Data Source value is read. The Provider and any other keys are ignored,
            ' whereas OleDb loads the provider named in the string.
            strFile = Regex.Match(strConnection, "Data Source=([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value.Trim()
        End Sub

        Public Sub Open()
            ' A missing database file raises FileNotFoundException here. The real Jet provider
            ' reports the same case as an OleDbException.
            If Not IO.File.Exists(strFile) Then Throw New IO.FileNotFoundException("Could not find file '" & strFile & "'.")
            objSqlite = New SqliteConnection("Data Source=" & strFile & ";Version=3;Default Timeout=30;Pooling=False")
            objSqlite.Open()
        End Sub

        Public Sub Close()
            If objSqlite IsNot Nothing Then objSqlite.Dispose()
            objSqlite = Nothing
        End Sub

        Public Function CreateCommand() As OleDbCommand
            Return New OleDbCommand With {.Connection = Me}
        End Function
    End Class

    Public Class OleDbCommand
        Public Property Connection As OleDbConnection
        Public Property CommandText As String
        Public ReadOnly Property Parameters As New OleDbParameterCollection
        ' As in OleDb, a command runs nothing while a reader it opened is still open.
        Private objOpenReader As OleDbDataReader

        Private Function Prepare() As SqliteCommand
            If objOpenReader IsNot Nothing AndAlso objOpenReader.bolOpen Then Throw New InvalidOperationException("There is already an open DataReader associated with this Command which must be closed first.")
            If Connection Is Nothing OrElse Connection.objSqlite Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
            Dim objCommand As SqliteCommand = Connection.objSqlite.CreateCommand()
            objCommand.CommandText = JetSql.Translate(CommandText)
            For Each objValue As Object In Parameters.aryValues
                objCommand.Parameters.Add(New SqliteParameter With {.Value = objValue})
            Next
            Return objCommand
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using objCommand As SqliteCommand = Prepare()
                Return objCommand.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Using objCommand As SqliteCommand = Prepare()
                Using objReader As SqliteDataReader = objCommand.ExecuteReader()
                    objOpenReader = New OleDbDataReader(objReader)
                    Return objOpenReader
                End Using
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Dim objReader As OleDbDataReader = ExecuteReader()
            Dim objValue As Object = If(objReader.Read(), objReader.GetValue(0), Nothing)
            objReader.Close()
            Return objValue
        End Function
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly aryValues As New List(Of Object)

        ' Jet binds the ? markers by position; the names are ignored.
        Public Function AddWithValue(ByVal strName As String, ByVal objValue As Object) As Object
            If objValue Is Nothing Then objValue = DBNull.Value
            If TypeOf objValue Is Boolean Then objValue = If(CBool(objValue), -1, 0)
            aryValues.Add(objValue)
            ' Returns the stored value itself, whereas OleDbParameterCollection.AddWithValue
            ' returns the OleDbParameter it creates.
            Return objValue
        End Function
    End Class

    Public Class OleDbDataReader
        Friend ReadOnly aryNames As New List(Of String)
        Private ReadOnly aryRows As New List(Of Object())
        Private intRow As Integer = -1
        Friend bolOpen As Boolean = True

        Friend Sub New(ByVal objReader As SqliteDataReader)
            For i As Integer = 0 To objReader.FieldCount - 1
                aryNames.Add(objReader.GetName(i))
            Next
            While objReader.Read()
                Dim aryRow(objReader.FieldCount - 1) As Object
                For i As Integer = 0 To aryRow.Length - 1
                    aryRow(i) = JetValue(objReader, i)
                Next
                aryRows.Add(aryRow)
            End While
        End Sub

        ' Jet's Long Integer, Yes/No and Date/Time types, as SQLite stores them.
        Private Shared Function JetValue(ByVal objReader As SqliteDataReader, ByVal i As Integer) As Object
            Dim objValue As Object
            Try
                objValue = objReader.GetValue(i)
            Catch ex As FormatException
                objValue = objReader.GetString(i)
            End Try
            If TypeOf objValue Is Long AndAlso CLng(objValue) >= Integer.MinValue AndAlso CLng(objValue) <= Integer.MaxValue Then Return CInt(objValue)
            Return objValue
        End Function

        Public Function Read() As Boolean
            intRow += 1
            Return intRow < aryRows.Count
        End Function

        Public Sub Close()
            ' Only marks the reader closed, so Read and GetValue keep working afterwards. A closed
            ' OleDbDataReader throws InvalidOperationException instead.
            bolOpen = False
        End Sub

        Public Function GetValue(ByVal i As Integer) As Object
            ' Before the first Read or past the last row, the index is out of range and this
            ' throws ArgumentOutOfRangeException. OleDbDataReader throws InvalidOperationException
            ' in that case.
            Return aryRows(intRow)(i)
        End Function

        Public Function IsDBNull(ByVal i As Integer) As Boolean
            Return TypeOf GetValue(i) Is DBNull
        End Function

        Public Function GetString(ByVal i As Integer) As String
            If IsDBNull(i) Then Throw New InvalidCastException("The value is DBNull.")
            Return Convert.ToString(GetValue(i), CultureInfo.InvariantCulture)
        End Function

        Public Function GetInt32(ByVal i As Integer) As Integer
            ' Converts whatever the column holds, so a text or Double value passes.
            ' OleDbDataReader.GetInt32 and GetBoolean throw InvalidCastException unless the column
            ' already has that type.
            Return Convert.ToInt32(GetValue(i))
        End Function

        Public Function GetBoolean(ByVal i As Integer) As Boolean
            Return Convert.ToBoolean(GetValue(i))
        End Function

        Public Function GetDateTime(ByVal i As Integer) As DateTime
            If TypeOf GetValue(i) Is DateTime Then Return GetValue(i)
            Return DateTime.Parse(GetString(i), CultureInfo.InvariantCulture)
        End Function
    End Class

    ' The Jet SQL dialect the program sends, rewritten for SQLite.
    Friend Module JetSql
        Public Function Translate(ByVal strSql As String) As String
            ' String literals are set aside so that nothing inside them is rewritten.
            Dim aryLiterals As New List(Of String)
            strSql = Regex.Replace(strSql, "'(?:[^']|'')*'", Function(m As Match)
                                                                 aryLiterals.Add(m.Value)
                                                                 Return ChrW(1) & (aryLiterals.Count - 1) & ChrW(2)
                                                             End Function)
            ' Jet reads a #date# literal in US order (month/day/year) or as yyyy-MM-dd, whatever the locale.
            strSql = Regex.Replace(strSql, "#([^#]+)#", Function(m As Match) "'" & DateTime.Parse(m.Groups(1).Value, CultureInfo.InvariantCulture).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'")
            strSql = Regex.Replace(strSql, "\bTrue\b", "-1", RegexOptions.IgnoreCase)
            strSql = Regex.Replace(strSql, "\bFalse\b", "0", RegexOptions.IgnoreCase)
            strSql = Regex.Replace(strSql, "@\w+", "?")
            strSql = Regex.Replace(strSql, "\bCOUNTER\b", "INTEGER", RegexOptions.IgnoreCase)
            strSql = Regex.Replace(strSql, "\b(TEXT\s*\(\s*\d+\s*\)|MEMO)", "TEXT COLLATE NOCASE", RegexOptions.IgnoreCase)
            strSql = Regex.Replace(strSql, "\bNUMBER\b", "DOUBLE", RegexOptions.IgnoreCase)
            ' SELECT TOP n becomes a LIMIT n at the end of the same (sub)query.
            Dim objTop As Match = Regex.Match(strSql, "\bSELECT\s+(DISTINCT\s+)?TOP\s+(\d+)\s+", RegexOptions.IgnoreCase)
            While objTop.Success
                Dim intEnd As Integer = objTop.Index + objTop.Length
                Dim intDepth As Integer = 0
                While intEnd < strSql.Length
                    If strSql(intEnd) = "("c Then intDepth += 1
                    If strSql(intEnd) = ")"c Then intDepth -= 1
                    If intDepth < 0 OrElse (intDepth = 0 AndAlso strSql(intEnd) = ";"c) Then Exit While
                    intEnd += 1
                End While
                strSql = strSql.Substring(0, objTop.Index) & "SELECT " & objTop.Groups(1).Value & strSql.Substring(objTop.Index + objTop.Length, intEnd - objTop.Index - objTop.Length) & " LIMIT " & objTop.Groups(2).Value & strSql.Substring(intEnd)
                objTop = Regex.Match(strSql, "\bSELECT\s+(DISTINCT\s+)?TOP\s+(\d+)\s+", RegexOptions.IgnoreCase)
            End While
            Return Regex.Replace(strSql, ChrW(1) & "(\d+)" & ChrW(2), Function(m As Match) aryLiterals(CInt(m.Groups(1).Value)))
        End Function
    End Module

End Namespace

Namespace ADODB

    Public Class Connection
        Friend objConnection As System.Data.OleDb.OleDbConnection

        Public Sub Open(ByVal strConnection As String)
            objConnection = New System.Data.OleDb.OleDbConnection(strConnection)
            objConnection.Open()
        End Sub

        Public Function Execute(ByVal strSql As String) As Object
            Dim objCommand As System.Data.OleDb.OleDbCommand = objConnection.CreateCommand()
            objCommand.CommandText = strSql
            ' Returns the count of affected rows, whereas ADO's Connection.Execute returns a
            ' Recordset.
            Return objCommand.ExecuteNonQuery()
        End Function

        Public Sub Close()
            objConnection.Close()
        End Sub
    End Class

    Public Class Recordset
        Private objReader As System.Data.OleDb.OleDbDataReader
        Private bolEOF As Boolean = True

        Public Sub Open(ByVal strSql As String, ByVal objConnection As Connection)
            Dim objCommand As System.Data.OleDb.OleDbCommand = objConnection.objConnection.CreateCommand()
            objCommand.CommandText = strSql
            objReader = objCommand.ExecuteReader()
            bolEOF = Not objReader.Read()
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return bolEOF
            End Get
        End Property

        Public Function Fields(ByVal strName As String) As Field
            If bolEOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
            Return New Field With {.Value = objReader.GetValue(objReader.aryNames.FindIndex(Function(s) String.Equals(s, strName, StringComparison.OrdinalIgnoreCase)))}
        End Function

        Public Sub Close()
            objReader = Nothing
            bolEOF = True
        End Sub
    End Class

    Public Class Field
        Public Property Value As Object
    End Class

End Namespace
