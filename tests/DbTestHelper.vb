' The tests share SqlDbOperating.g_db and the data files beside the library, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module DbTestHelper
    Friend ReadOnly LibraryDir As String = IO.Path.GetDirectoryName(GetType(ProjectSJClass).Assembly.Location)
    Friend ReadOnly MasterPath As String = IO.Path.Combine(LibraryDir, "Data", "Default", "MainDB.cxt")

    ''' <summary>
    ''' A new empty database file (SQLite opens a zero-length file as an empty database), made the
    ''' project database, with the given statements run in it.
    ''' </summary>
    Friend Function NewProjectDb(ParamArray statements() As String) As DbClass
        Dim db As New DbClass
        Assert.True(db.DbLogin(IO.Path.GetTempFileName(), "<db-password>"))
        For Each statement As String In statements
            Assert.True(db.ExecSQLPara(statement, True), statement)
        Next
        SqlDbOperating.g_db = db
        Return db
    End Function

    ''' <summary>
    ''' The example's sample project at version 1.0, made the project database.
    ''' </summary>
    Friend Function SampleProjectDb(ParamArray statements() As String) As DbClass
        Return NewProjectDb({IO.File.ReadAllText(IO.Path.Combine(LibraryDir, "SampleProject.sql"))}.Concat(statements).ToArray())
    End Function

    ''' <summary>
    ''' An upgrader whose master database is open, as GetLastNo leaves it in SJProject.
    ''' </summary>
    Friend Function Upgrader() As ProjectSJClass
        Dim sj As New ProjectSJClass
        Assert.True(sj.mindb.DbLogin(MasterPath, "<db-password>"))
        Return sj
    End Function

    Friend Function Scalar(ByVal db As DbClass, ByVal sql As String, ParamArray values() As Object) As Object
        Dim ds As DataSet = Nothing
        db.SqlParameters.AddRange(values)
        Assert.True(db.QueryInterfacePara(sql, ds), sql)
        Return ds.Tables(0).Rows(0)(0)
    End Function

    ''' <summary>
    ''' The rows of a query, fields joined by "|" and rows by ";".
    ''' </summary>
    Friend Function Rows(ByVal db As DbClass, ByVal sql As String) As String
        Dim ds As DataSet = Nothing
        Assert.True(db.QueryInterfacePara(sql, ds), sql)
        Return String.Join(";", ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(dr) String.Join("|", dr.ItemArray)))
    End Function
End Module
