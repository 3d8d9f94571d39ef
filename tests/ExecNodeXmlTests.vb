''' <summary>
''' execNodeXml takes each sql child of the node in document order and splits its sqlValue on ";".
''' It runs the pieces one by one, skips empty ones and keeps going after a statement fails, so the
''' missing table stops nothing and ids 1, 2 and 3 are all inserted.
''' </summary>
Public Class ExecNodeXmlTests
    <Fact>
    Public Sub RunsEachPieceInOrderSkippingEmptyOnesAndGoingOnAfterAFailure()
        Dim db = NewProjectDb("create table t(id int)")
        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.LoadXml("<criterion Name='x'><sql sqlValue='insert into t values(1);;insert into missing values(9); insert into t values(2);' />" &
                       "<sql sqlValue='insert into t values(3)' /></criterion>")
        Call New ProjectSJClass().execNodeXml(xmlDoc.DocumentElement, db)
        ' Ordering by rowid gives insertion order, so this also checks that the pieces ran in
        ' sequence.
        Assert.Equal("1;2;3", Rows(db, "select id from t order by rowid"))
    End Sub
End Class
