''' <summary>
''' Upgrades a project database to the master version, doing the host's part: it opens the database,
''' makes it the project database and hands it over with the document of the model.
''' </summary>
Module Program
    Function Main(ByVal args As String()) As Integer
        Dim db As New DbClass
        If args.Length <> 1 OrElse Not db.DbLogin(args(0), "<db-password>") Then
            Console.WriteLine("用法: Example.exe 工程数据库文件")
            Return 1
        End If
        SqlDbOperating.g_db = db
        Console.WriteLine("升级前版本: " & ProjectNo(db))
        Dim ok As Boolean = New ProjectSJClass().SJProject(db, HostDocument(db))
        Console.WriteLine("升级后版本: " & ProjectNo(db))
        Console.WriteLine("SJProject: " & ok)
        db.Dispose()
        Return If(ok, 0, 1)
    End Function

    ''' <summary>
    ''' The model as the host holds it: a family type for each revitId the project's components name.
    ''' </summary>
    Function HostDocument(ByVal db As DbClass) As Document
        Dim doc As New Document
        Dim ds As DataSet = Nothing
        If db.QueryInterfacePara("select distinct revitId from pub_cpt_item where revitId>0", ds) Then
            For Each dr As DataRow In ds.Tables(0).Rows
                doc.AddElement(New ElementId(CInt(dr(0))), New FamilySymbol)
            Next
        End If
        Return doc
    End Function

    Function ProjectNo(ByVal db As DbClass) As String
        Dim ds As DataSet = Nothing
        If Not db.QueryInterfacePara("select no from prj_project", ds) OrElse ds.Tables(0).Rows.Count = 0 Then Return "?"
        Return ds.Tables(0).Rows(0)(0).ToString
    End Function
End Module
