' Stand-in for the Jet OLE DB provider (System.Data.OleDb), which Mono does not implement. Compiled into the
' program only off Windows; Visual Basic binds these names before the framework's, so frmWebUpdate is unchanged.
' Only the members frmWebUpdate calls. The work is handed on to SQLite through Mono.Data.Sqlite: here an .mdb file
' is an SQLite database. What Jet does and the program relies on is kept: "\" paths, a missing file is an error,
' the password is ignored, "?" parameters bind in order, LIKE with %, _ and [..] without regard to case, LEN and LEFT.

Namespace System.Data.OleDb

Public Enum OleDbType
    [Date] = 7
End Enum

Public NotInheritable Class OleDbSchemaGuid
    Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
End Class

Public Class OleDbConnection
    Private cnSqlite As SqliteConnection

    Public Property ConnectionString As String = ""

    Shared Sub New()
        SqliteFunction.RegisterFunction(GetType(JetLike))
        SqliteFunction.RegisterFunction(GetType(JetLen))
        SqliteFunction.RegisterFunction(GetType(JetLeft))
    End Sub

    Friend ReadOnly Property Sqlite As SqliteConnection
        Get
            Return cnSqlite
        End Get
    End Property

    Public Sub Open()
        Dim sFile As String = Regex.Match(ConnectionString, "Data Source=([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value.Replace("\", "/")
        If Not IO.File.Exists(sFile) Then
            Throw New InvalidOperationException("Could not find file '" & sFile & "'.")
        End If
        cnSqlite = New SqliteConnection("Data Source=" & sFile)
        cnSqlite.Open()
    End Sub

    Public Sub Close()
        If cnSqlite IsNot Nothing Then
            cnSqlite.Dispose()
            cnSqlite = Nothing
        End If
    End Sub

    ' The tables of the database: TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, TABLE_TYPE.
    Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
        Dim dt As New DataTable("Tables")
        For Each sColumn In {"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "TABLE_TYPE"}
            dt.Columns.Add(sColumn, GetType(String))
        Next
        Using cmd As New SqliteCommand("SELECT name FROM sqlite_master WHERE type='table' ORDER BY name", cnSqlite)
            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    dt.Rows.Add(Nothing, Nothing, reader.GetString(0), "TABLE")
                End While
            End Using
        End Using
        Return dt
    End Function
End Class

Public Class OleDbParameter
    Public Property ParameterName As String
    Public Property Value As Object
End Class

Public Class OleDbParameterCollection
    Friend ReadOnly Items As New List(Of OleDbParameter)

    Public Function AddWithValue(ByVal sName As String, ByVal oValue As Object) As OleDbParameter
        Dim param As New OleDbParameter With {.ParameterName = sName, .Value = oValue}
        Items.Add(param)
        Return param
    End Function

    Public Function Add(ByVal sName As String, ByVal type As OleDbType) As OleDbParameter
        Return AddWithValue(sName, Nothing)
    End Function
End Class

Public Class OleDbCommand
    Private ReadOnly sSQL As String
    Private ReadOnly cn As OleDbConnection

    Public ReadOnly Property Parameters As New OleDbParameterCollection

    Public Sub New(ByVal sCommandText As String, ByVal connection As OleDbConnection)
        sSQL = sCommandText
        cn = connection
    End Sub

    Public Function ExecuteNonQuery() As Integer
        Using cmd = ToSqlite()
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ' Jet's LEFT is a keyword to SQLite; "?" parameters are bound in their order.
    Friend Function ToSqlite() As SqliteCommand
        Dim cmd As New SqliteCommand(Regex.Replace(sSQL, "\bLEFT\s*\(", "JETLEFT(", RegexOptions.IgnoreCase), cn.Sqlite)
        For Each param In Parameters.Items
            cmd.Parameters.Add(New SqliteParameter() With {.Value = param.Value})
        Next
        Return cmd
    End Function
End Class

Public Class OleDbDataAdapter
    Private ReadOnly cn As OleDbConnection

    Public ReadOnly Property SelectCommand As OleDbCommand

    Public Sub New(ByVal sSelectCommandText As String, ByVal connection As OleDbConnection)
        SelectCommand = New OleDbCommand(sSelectCommandText, connection)
        cn = connection
    End Sub

    ' Like Jet's adapter, it opens a closed connection for the fill and closes it again.
    Public Function Fill(ByVal ds As DataSet, ByVal sTable As String) As Integer
        Dim bOpened As Boolean = cn.Sqlite Is Nothing
        If bOpened Then cn.Open()
        Try
            Using cmd = SelectCommand.ToSqlite(), da As New SqliteDataAdapter(cmd)
                Return da.Fill(ds, sTable)
            End Using
        Finally
            If bOpened Then cn.Close()
        End Try
    End Function
End Class

' X LIKE Y as Jet reads it: %, _ and [..] (or [!..]) classes, without regard to case.
<SqliteFunction(Name:="like", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class JetLike
    Inherits SqliteFunction

    Public Overrides Function Invoke(ByVal args() As Object) As Object
        If IsDBNull(args(0)) OrElse IsDBNull(args(1)) Then Return DBNull.Value
        Dim sPattern As String = Regex.Replace(CStr(args(0)), "\[!?[^\]]*\]|%|_|[^\[%_]+|\[", _
            Function(m As Match)
                Select Case m.Value
                    Case "%" : Return ".*"
                    Case "_" : Return "."
                End Select
                If m.Value.Length > 1 AndAlso m.Value.StartsWith("[") Then
                    Return "[" & If(m.Value.StartsWith("[!"), "^" & m.Value.Substring(2), m.Value.Substring(1))
                End If
                Return Regex.Escape(m.Value)
            End Function)
        Return If(Regex.IsMatch(CStr(args(1)), "^" & sPattern & "$", RegexOptions.IgnoreCase Or RegexOptions.Singleline), 1, 0)
    End Function
End Class

<SqliteFunction(Name:="LEN", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class JetLen
    Inherits SqliteFunction

    Public Overrides Function Invoke(ByVal args() As Object) As Object
        If IsDBNull(args(0)) Then Return DBNull.Value
        Return CStr(args(0)).Length
    End Function
End Class

<SqliteFunction(Name:="JETLEFT", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class JetLeft
    Inherits SqliteFunction

    Public Overrides Function Invoke(ByVal args() As Object) As Object
        If IsDBNull(args(0)) Then Return DBNull.Value
        Return Strings.Left(CStr(args(0)), CInt(args(1)))
    End Function
End Class

End Namespace
