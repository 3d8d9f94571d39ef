''' <summary>
''' Both overloads, one reading g_db and one taking the database as an argument, return the largest
''' id plus one: ids 41 and 7 give 42, not the row count plus one or the last id plus one. An empty
''' table gives 1, and a missing table gives 0 rather than an error.
''' </summary>
Public Class GetTableNextIDTests
    <Fact>
    Public Sub BothOverloadsGiveOneOnEmptyMaxPlusOneOtherwiseAndZeroWhenMissing()
        Dim db = NewProjectDb("create table t(id int, name nvarchar(10))")
        Assert.Equal(1, ProjectSJClass.GetTableNextID("t"))
        Assert.Equal(1, ProjectSJClass.GetTableNextID(db, "t"))
        db.ExecSQLPara("insert into t values(41,'a')", True)
        db.ExecSQLPara("insert into t values(7,'b')", True)
        Assert.Equal(42, ProjectSJClass.GetTableNextID("t"))
        Assert.Equal(42, ProjectSJClass.GetTableNextID(db, "t"))
        Assert.Equal(0, ProjectSJClass.GetTableNextID("missing"))
        Assert.Equal(0, ProjectSJClass.GetTableNextID(db, "missing"))
    End Sub
End Class
