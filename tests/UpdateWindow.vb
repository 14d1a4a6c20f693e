' frmWebUpdate as its Load leaves it just past the user-registration check, which stays in force: settings
' loaded, work folder made, years enabled, grid set up. The window tests begin here and call the window's own
' methods and handlers.
Public Class UpdateWindow
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(TestContext.CurrentContext.TestDirectory, "..", "..", "..", ".."))

    Public ReadOnly Form As New frmWebUpdate()
    Public ReadOnly DB As String

    ' An installation with data for the years given and its empty UpdateLog.mdb, IndexTbl_B.mdb and IndexTbl_B_Master.mdb.
    Public Sub New(ParamArray iYears() As Integer)
        Installation.Make(iYears)
        DB = Path.Combine(Installation.Dir, "DB")
        MakeDB(Path.Combine(DB, "UpdateLog.mdb"), "src/Database/UpdateLog.sql")
        MakeDB(Path.Combine(DB, "IndexTbl_B.mdb"), "src/Database/IndexTbl_B.sql")
        MakeDB(Path.Combine(DB, "IndexTbl_B_Master.mdb"), "src/Database/IndexTbl_B_Master.sql")
        Set_SubjectCode()
        Run("SetPath")
        SetYear_Of_Enabled()
        Run("SetDataGrid")
        Field("objMutex") = New Threading.Mutex()
    End Sub

    Public ReadOnly Property WorkDir As String
        Get
            Return Path.Combine(DB, "Update")
        End Get
    End Property

    ' What Load does next: the list read from the server (InitTable, which must succeed), then its file deleted.
    Public Sub List()
        Assert.AreEqual("", Run("InitTable"))
        Run("DelWebUpdateDB")
    End Sub

    Public Function Run(sMethod As String, ParamArray args() As Object) As Object
        Return GetType(frmWebUpdate).GetMethod(sMethod, Flags).Invoke(Form, args)
    End Function

    ' A click or other event, through the window's own handler.
    Public Sub Raise(sHandler As String)
        Run(sHandler, Form, EventArgs.Empty)
    End Sub

    Public Property Field(sName As String) As Object
        Get
            Return GetType(frmWebUpdate).GetField(sName, Flags).GetValue(Form)
        End Get
        Set(value As Object)
            GetType(frmWebUpdate).GetField(sName, Flags).SetValue(Form, value)
        End Set
    End Property

    Public Function Control(sName As String) As Control
        Return DirectCast(GetType(frmWebUpdate).GetProperty(sName, Flags).GetValue(Form), Control)
    End Function

    ' The grid's rows as the user sees them.
    Public Function Grid() As DataTable
        Dim dg = DirectCast(Control("dgWebUpdate"), DataGrid)
        Return DirectCast(dg.DataSource, DataSet).Tables(dg.DataMember)
    End Function

    ' An .mdb (an SQLite database here) made from schema files of the repository and then the statements given.
    Public Shared Sub MakeDB(sFile As String, sSchema As String, ParamArray sStatements() As String)
        Using cn As New SqliteConnection("Data Source=" & sFile)
            cn.Open()
            For Each sSql In sSchema.Split({"|"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) File.ReadAllText(Path.Combine(Root, s))).Concat(sStatements)
                Using cmd As New SqliteCommand(sSql, cn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Public Shared Function Query(sFile As String, sSql As String) As DataTable
        Dim dt As New DataTable()
        Using cn As New SqliteConnection("Data Source=" & sFile), da As New SqliteDataAdapter(sSql, cn)
            da.Fill(dt)
        End Using
        Return dt
    End Function
End Class
