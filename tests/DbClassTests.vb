''' <summary>
''' Checks the DbClass contract that the upgrade code relies on. Parameters bind to ? markers in the
''' order they were added. A failing statement or query returns False instead of throwing, and
''' SqlParameters is empty afterwards either way. A failed query leaves ds as Nothing even when a
''' DataSet was passed in. Opening a missing file fails, and loadXml returns Nothing for the same
''' path.
''' </summary>
Public Class DbClassTests
    <Fact>
    Public Sub BindsParametersInOrderAndAnswersFalseOnErrorsWithoutThrowing()
        Dim db = NewProjectDb("create table t(id int, name nvarchar(10))")
        db.SqlParameters.Add(1)
        db.SqlParameters.Add("a")
        Assert.True(db.ExecSQLPara("insert into t values(?,?)", True))
        Assert.Equal("1|a", Rows(db, "select * from t"))

        db.SqlParameters.Add(2)
        ' Value 2 was added for a statement that fails, and the following assertion shows the
        ' Finally block still emptied the list.
        Assert.False(db.ExecSQLPara("insert into missing values(?)", True))
        Assert.Empty(db.SqlParameters)
        Dim ds As New DataSet
        db.SqlParameters.Add(2)
        Assert.False(db.QueryInterfacePara("select * from missing where id=?", ds, "查询出错"))
        ' ds was set to a new DataSet before the call, so Nothing here proves the failure path
        ' overwrites it.
        Assert.Null(ds)
        Assert.Empty(db.SqlParameters)

        Dim missingFile As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".cxt")
        Assert.False(New DbClass().DbLogin(missingFile, "<db-password>"))
        ' The failed login must not leave an empty database file behind at that path.
        Assert.False(IO.File.Exists(missingFile))
        Assert.Null(New ProjectXmlAndImge.docConfigLib().loadXml(missingFile))
    End Sub
End Class
