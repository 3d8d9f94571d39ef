' Plain stand-ins for the rebar engine, which computes rebars from the model and is not rebuilt here.
' They read and write the project database that SqlDB.SqlDbOperating.g_db holds; SqlDB lives in the
' library that references this project, so it is reached late-bound.

Namespace PublicDataProcessing
    Public Class RebarDBClass
        '钢筋级别 → 钢筋类别，常用级别
        Public Shared Function NewGetGJTypeCol() As Collection
            Dim col As New Collection
            col.Add("一级钢", "HPB300")
            col.Add("二级钢", "HRB335")
            col.Add("三级钢", "HRB400")
            col.Add("四级钢", "HRB500")
            Return col
        End Function

        ''' <summary>
        ''' The cover table the engine would use: empty here.
        ''' </summary>
        Public Shared Function GetBHCPLyCol1() As Collection
            Return New Collection
        End Function
    End Class
End Namespace

Namespace rebarProject
    Public Class RebarProjectPublicClass
        Friend Shared ReadOnly Property ProjectDb As Object
            Get
                Return Type.GetType("SqlDB.SqlDbOperating, TjGjUIClass", True).GetField("g_db").GetValue(Nothing)
            End Get
        End Property

        ''' <summary>
        ''' One NewSteelModule per row the query returns, its formula the current jsj of its shape.
        ''' </summary>
        Public Shared Sub LoadRebarfromDB(ByVal sql As String, ByVal rebarcol As Collection, ByVal bhCpylcol As Collection, ByVal doc As Document)
            Dim db As Object = ProjectDb
            Dim ds As DataSet = Nothing
            db.SqlParameters.Clear()
            If Not db.QueryInterfacePara(sql, ds) Then Return
            For Each dr As DataRow In ds.Tables(0).Rows
                Dim shapeDs As DataSet = Nothing
                db.SqlParameters.Add(dr("th").ToString)
                db.QueryInterfacePara("select jsj from pub_cpt_zdygjname where name=?", shapeDs)
                Dim rebar As New NewSteelModule With {.id = dr("id"), .dgzl = Val(dr("dgzl").ToString), .zgs = Val(dr("zgs").ToString)}
                If shapeDs IsNot Nothing AndAlso shapeDs.Tables(0).Rows.Count > 0 Then rebar.jsj = shapeDs.Tables(0).Rows(0)(0).ToString
                rebarcol.Add(rebar)
            Next
        End Sub
    End Class

    Public Class NewSteelModule
        Public id As Object
        Public jsj As String = ""
        Public dgzl As Double
        Public zgs As Double

        '写回计算式和总重(单根重×总根数，保留n位小数)
        Public Sub Print_hjzl(ByVal n As Integer)
            Dim db As Object = RebarProjectPublicClass.ProjectDb
            db.SqlParameters.Clear()
            db.SqlParameters.Add(jsj)
            db.SqlParameters.Add(Math.Round(dgzl * zgs, n))
            db.SqlParameters.Add(id)
            db.ExecSQLPara("update gj_compute_result set gszj=?,hjzl=? where id=?", True)
        End Sub
    End Class

    Public Class PolegjzsClass
        Private cptId As Integer
        Private insId As Integer
        Private elem As Element
        Private isunExpand As Boolean
        Private gjorder As Integer

        Public Sub init(ByVal cptId As Integer, ByVal insId As Integer, ByVal elem As Element, ByVal isunExpand As Boolean, ByVal gjorder As Integer)
            Me.cptId = cptId
            Me.insId = insId
            Me.elem = elem
            Me.isunExpand = isunExpand
            Me.gjorder = gjorder
        End Sub

        ''' <summary>
        ''' Copies the default stirrup layout gjzsId to the component; ishxg is 1 where not shown.
        ''' </summary>
        Public Sub SaveIns(ByVal gjzsId As Integer, ByVal cptId As Integer, ByVal gjshow As Boolean, ByVal isunExpand As Boolean, ByVal doc As Document)
            Dim db As Object = RebarProjectPublicClass.ProjectDb
            db.SqlParameters.Clear()
            db.SqlParameters.Add(cptId)
            db.SqlParameters.Add(gjzsId)
            db.ExecSQLPara("insert into gj_ins_gjzs_cjinfo select ?,id,linexh,dfb,info,isjj,0,null,null from gj_gjzs_Defaultcjinfo where pid=?", True)
            db.SqlParameters.Add(cptId)
            db.SqlParameters.Add(If(gjshow, 0, 1))
            db.SqlParameters.Add(gjzsId)
            db.ExecSQLPara("insert into gj_ins_gjzs_gjinfo select ?,cjxh,info,?,0 from gj_gjzs_defaulgjtinfo where pid=?", True)
        End Sub
    End Class
End Namespace
