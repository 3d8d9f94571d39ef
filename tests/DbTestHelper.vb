Friend Module DbTestHelper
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

    Friend Function Scalar(ByVal db As DbClass, ByVal sql As String, ParamArray values() As Object) As Object
        Dim ds As DataSet = Nothing
        db.SqlParameters.AddRange(values)
        Assert.True(db.QueryInterfacePara(sql, ds), sql)
        Return ds.Tables(0).Rows(0)(0)
    End Function
End Module
