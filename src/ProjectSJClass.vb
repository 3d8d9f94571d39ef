' Upgrades a project database to the schema and reference data of the main database that GetLastNo
' logs into mindb. SJProject walks the project through the hard-coded early stages keyed on
' prj_project.no, then hands off to UpdataData. UpdataData repeatedly matches the current number
' against a criterion node of DbSJ.xml, runs the version-specific fixes in ProjectDbSj, then runs
' that node's own SQL. Many fixes empty a project table and refill it from mindb, MainDB.cxt or
' the rule file CCalcRule\<rulename>.cr. The Boolean fields stop the guarded fixes from repeating
' within one instance. Some steps use the g_db passed in and others use the shared
' SqlDbOperating.g_db, so both must point at the same project for the steps to agree.
Imports SqlDB
Imports ProjectXmlAndImge
Imports rebarProject
Imports PublicDataProcessing
Imports FunctionByCad
Imports rebarProject.RebarProjectPublicClass
Imports Func
Imports Autodesk.Revit.DB
Imports System.Data.SqlServerCe

Public Class ProjectSJClass

    ''' <summary>
    ''' Main (default) database used as the source of fresh rows. It is logged in only by GetLastNo,
    ''' so SJProject must call that before any step below reads mindb.
    ''' </summary>
    Public mindb As New DbClass
    ''' <summary>
    ''' Names the upgrade script file: UpdataData loads Data\Default\DbSJ.xml built from this value.
    ''' </summary>
    Public classname As String = "DbSJ"
    Public docConfig As New docConfigLib
    ''' <summary>
    ''' Criterion node matched for the current project number in UpdataData. After the run it still
    ''' holds the last node found.
    ''' </summary>
    Public ShapeNode As Xml.XmlNode = Nothing
    ''' <summary>
    ''' Project version number last read from prj_project by UpdataData.
    ''' </summary>
    Private noStr As String = ""
    Public IsSjNode As Boolean = False
    Public IsGjzsUpgraded As Boolean = False
    Private IsCalcrule As Boolean = False
    ''' <summary>
    ''' Guards DbSj3064 across its six trigger versions. DbSj3051 calls DbSj3064 directly without
    ''' setting this flag.
    ''' </summary>
    Private IsSj3064 As Boolean = False
    Public IsUpgrade3073Done As Boolean = False
    ''' <summary>
    ''' Guards RebarGJAdd for version 3.0.8.2.
    ''' </summary>
    Private IsGjAdd As Boolean = False



    '数据迁移中规则名称更新
    Public Sub SjCountParmate(ByVal countId As List(Of String))
        '查询出所有添加的系数项(包括标高：楼层标高、楼层高度、垫层标高)
        Dim strsql1 As String = "select c.id as addid,c.pid as addpid,c.value,c.name as addanme ,a.pid,a.id,a.name,a.condition,b.typename " +
        "from pub_cpt_addparam c, pub_cpt_count as a " +
        "left join pub_cpt_class as b ON a.pid=b.id where c.pid=a.id order by c.pid"

        ' Collects the master list of extra parameters (pub_cpt_addparam joined to its count item
        ' and component class). It then rebuilds the parameter rows of three item-detail tables
        ' from that list. Only parameters whose own id (c.id, returned as addid) is in countId are
        ' kept. With an empty countId the dictionary stays empty, and every UpdataCountParemet
        ' call below skips all rows, so nothing is deleted or changed.
        Dim ds As DataSet = Nothing
        SqlDbOperating.g_db.SqlParameters.Clear()
        ' A failed or empty query leaves ds unusable, and the check below then leaves the
        ' dictionary empty.
        SqlDbOperating.g_db.QueryInterfacePara(strsql1, ds)
        '根据构件名称、项目名称保存系数值
        '构件名称+项目名称
        Dim pub_cpt_countCol As New Dictionary(Of String, List(Of DataRow))

        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            For Each dr As DataRow In ds.Tables(0).Rows
                '构件ID
                Dim cptId As String = dr("addid").ToString
                If countId.Contains(cptId) = False Then
                    Continue For
                End If
                ' typename comes from the class joined through a.pid. Because of the left join, a
                ' count item with no class gives an empty type, and its key is then just the item
                ' name.
                Dim typeName As String = dr("typename").ToString

                Dim name As String = dr("name").ToString

                ' Each type+item key gathers all its parameter rows. The key joins the two names with
                ' no separator, for example "基础梁" + "土方外运", and UpdataCountParemet builds its
                ' lookup key the same way.
                If pub_cpt_countCol.ContainsKey(typeName + name) = False Then
                    Dim paramRows As New List(Of DataRow)
                    paramRows.Add(dr)
                    pub_cpt_countCol.Add(typeName + name, paramRows)
                Else
                    pub_cpt_countCol(typeName + name).Add(dr)
                End If
            Next
        End If
        '更新表系数值
        '查询表sys_cpt_zdy_detail
        Dim Usercptsql As String = "select a.id,a.pid,a.parent_id,a.qd_no,a.qd_name,a.qd_dw,a.countitem,a.property,a.addstr," +
                                "a.calcrule,a.express,a.yl1,a.yl2,b.typename FROM sys_cpt_zdy_detail as a LEFT JOIN pub_cpt_class as b ON a.pid=b.id"
        ' The user-defined detail rows keep their parameters in sys_cpt_zdy_detail_add, and their
        ' summary text goes to sys_cpt_zdy_detail.addstr.
        UpdataCountParemet(Usercptsql, pub_cpt_countCol, "sys_cpt_zdy_detail_add", "sys_cpt_zdy_detail")
        '查询表sys_cpt_item_detail
        Dim ItemCptsql As String = "select a.pid,a.id,a.countitem,b.typename from " +
                                   "sys_cpt_item_detail a left join pub_cpt_class b on a.pid=b.id"
        UpdataCountParemet(ItemCptsql, pub_cpt_countCol, "sys_cpt_item_detail_add", "sys_cpt_item_detail")

        ' For pub_cpt_item_detail the class is reached through pub_cpt_item (b.pid), since the
        ' detail row's own pid points at the item, not the class.
        Dim Pubcptsql As String = "select a.id,a.pid,a.countitem,b.pid,c.typename " +
                                  "from pub_cpt_item_detail a " +
                                  "left join pub_cpt_item b on b.id=a.pid left join pub_cpt_class c on c.id=b.pid"
        ' The parameters of pub_cpt_item_detail rows live in ins_cpt_item_detail_add, so that
        ' table is the one rebuilt here.
        UpdataCountParemet(Pubcptsql, pub_cpt_countCol, "ins_cpt_item_detail_add", "pub_cpt_item_detail")
    End Sub
    '修改参数表
    Public Sub UpdataCountParemet(ByVal sql As String, ByVal pub_cpt_countCol As Dictionary(Of String, List(Of DataRow)), ByVal updatePareTable As String, ByVal tableName As String)
        '获取添加参数集合
        Dim updateDs As DataSet = Nothing
        ' Every parameter row is read here, before the loop below deletes any of them. That
        ' earlier read is what lets a value the user already set survive the delete below and be
        ' written back.
        Dim selectsql As String = "select * from " & updatePareTable
        SqlDbOperating.g_db.QueryInterfacePara(selectsql, updateDs, "")

        ' Groups the existing parameter rows by pid, which is the id of the detail row they belong
        ' to.
        Dim updateParDic As New Dictionary(Of String, List(Of DataRow))
        If updateDs IsNot Nothing AndAlso updateDs.Tables.Count > 0 Then
            For Each dr As DataRow In updateDs.Tables(0).Rows
                '项目ID
                Dim cptId As String = dr("pid").ToString
                If updateParDic.ContainsKey(cptId) Then
                    updateParDic(cptId).Add(dr)
                Else
                    Dim paramRows As New List(Of DataRow)
                    paramRows.Add(dr)
                    updateParDic.Add(cptId, paramRows)
                End If

            Next
        End If
        ' Cleared so the caller's select below fills a fresh DataSet.
        updateDs = Nothing

        SqlDbOperating.g_db.SqlParameters.Clear()
        SqlDbOperating.g_db.QueryInterfacePara(sql, updateDs)
        If updateDs IsNot Nothing AndAlso updateDs.Tables.Count > 0 AndAlso updateDs.Tables(0).Rows.Count > 0 Then
            For Each dr As DataRow In updateDs.Tables(0).Rows
                Dim typeName As String = dr("typename").ToString
                Dim countitem As String = dr("countitem").ToString

                ' Detail rows whose type+countitem has no master parameters are skipped entirely.
                ' Their parameter rows and addstr stay as they are.
                If pub_cpt_countCol.ContainsKey(typeName + countitem) = False Then
                    Continue For
                End If
                Dim paramRows As List(Of DataRow) = pub_cpt_countCol(typeName + countitem)
                Dim itemId As String = dr("id").ToString
                '添加系数字符串
                Dim addStr As String = ""

                ' Old values keyed by parameter name. VB Collection keys ignore case. When a name
                ' appears twice, the first value read is kept.
                Dim modelTempcol As New Collection

                ' All parameters of this item are removed and rebuilt from the master list. The
                ' select text held in sql has already run above, so reusing the variable does not
                ' affect the loop.
                sql = "delete from " + updatePareTable + " where pid=?"
                SqlDbOperating.g_db.SqlParameters.Clear()
                SqlDbOperating.g_db.SqlParameters.Add(itemId)
                SqlDbOperating.g_db.ExecSQLPara(sql, True)
                If updateParDic.ContainsKey(itemId) Then
                    '得到已经添加项的项目ID
                    For Each drtp As DataRow In updateParDic(itemId)
                        Dim modelName As String = drtp("name").ToString
                        Dim value As String = drtp("value").ToString
                        If modelTempcol.Contains(modelName) = False Then
                            modelTempcol.Add(value, modelName)
                        End If
                    Next
                End If

                ' Inserts one row per master parameter, in the master list's order (c.pid order
                ' from the first query). For example, if the master says 垫层外扩 with 100 and the
                ' user had stored 150, the row is written with 150. A parameter the user never had
                ' gets the master default.
                For Each drAdd As DataRow In paramRows
                    '添加参数，如果已经添加，数值不变，如果没有添加，默认
                    Dim modelName As String = drAdd("addanme").ToString
                    Dim value As String = drAdd("value").ToString
                    If modelTempcol.Contains(modelName) Then
                        value = modelTempcol(modelName).ToString
                    End If

                    ' The next id is max(id)+1 from SqlDbOperating.g_db. It is read again after
                    ' every insert, so rows added in this loop get rising ids.
                    Dim nextId As String = GetTableNextID(updatePareTable).ToString
                    sql = "insert into " + updatePareTable + " values(?,?,?,?)"
                    SqlDbOperating.g_db.SqlParameters.Clear()
                    SqlDbOperating.g_db.SqlParameters.Add(itemId)
                    SqlDbOperating.g_db.SqlParameters.Add(nextId)
                    SqlDbOperating.g_db.SqlParameters.Add(modelName)
                    SqlDbOperating.g_db.SqlParameters.Add(value)
                    SqlDbOperating.g_db.ExecSQLPara(sql, True)
                    ' Builds the summary text, for example "垫层外扩(150),垫层厚度(100)" after the
                    ' trailing comma is trimmed below.
                    addStr += drAdd("addanme").ToString + "(" + value + "),"
                Next
                If addStr <> "" Then
                    addStr = addStr.TrimEnd(",")
                End If

                ' The summary is written to the detail table itself, for the same row whose
                ' parameters were just rebuilt.
                sql = "update " + tableName + " set addstr=? where id=?"
                SqlDbOperating.g_db.SqlParameters.Clear()
                SqlDbOperating.g_db.SqlParameters.Add(addStr)
                SqlDbOperating.g_db.SqlParameters.Add(dr("id"))
                SqlDbOperating.g_db.ExecSQLPara(sql, True)
            Next
        End If

    End Sub
    '更新结构层构件中部分规则中的项目名称（数据库版本“4.1.1.6”）  此处不是比较单位，而是规则中的项目名称。
    Public Sub SjCountName(pjNo As String)

        Select Case pjNo
            Case "4.1.1.6"
                SqlDbOperating.DBOperationClass.SjCountName("人工挖孔灌注桩", "桩基体积", "桩身体积")
                SqlDbOperating.DBOperationClass.SjCountName("冲(钻)孔灌注桩", "桩基体积", "桩身体积")
                SqlDbOperating.DBOperationClass.SjCountName("集水井", "集水坑土方体积(含工作面)", "集水井土方体积(含工作面)")
                SqlDbOperating.DBOperationClass.SjCountName("集水井", "集水坑土方体积(不含工作面)", "集水井土方体积(不含工作面)")
        End Select

    End Sub

    Public Function SJProject(ByVal g_db As DbClass, ByVal doc As Document) As Boolean
        '保存项目版本号
        Dim LastNo As String = GetLastNo(g_db)
        If LastNo = "0" Then
            Return False
        End If
        Dim CurNo As String = GetCurNo(g_db) '可能大于1条记录

        ' The progress bar stays up for the whole upgrade, and the Finally below closes it on
        ' every exit path, including Return False.
        Dim marqueeProgress As New MarqueeProgressClass
        marqueeProgress.StartProgress("正在升级工程...")

        Try
            Do While True
                If CurNo = "0" Then
                    Exit Do
                End If
                CurNo = GetCurNo(g_db)
                ' Reaching the main database number ends only this hard-coded loop. UpdataData
                ' below still runs.
                If CurNo = LastNo Then  '到最后一个版本
                    Exit Do
                End If

                Select Case CurNo
                    Case "1.0"
                        UpdateTableColum(g_db)
                        checkX(g_db)
                        AddTable(g_db)
                        LoadGjzsData(g_db)
                        UpdateTable(g_db)
                        UpdateNo(g_db, "1.1.0.7")
                    Case "1.1.0.7"
                        InitUpdateTableData(g_db)
                        UpdateNo(g_db, "2.0.0.1") '新的版本号
                    Case Else
                        Exit Do
                End Select
            Loop
            ' 数据表修改
            UpdataData(g_db, doc) '数据操作

        Catch ex As Exception
            ' Any exception from the stages or from UpdataData ends here. Statements that already
            ' ran before the exception are not undone by this method.
            MsgBox("数据库升级失败！", , "提示")
            Return False
        Finally
            marqueeProgress.EndProgress()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Drives the script-based upgrade. It reads prj_project.no, finds the criterion in DbSJ.xml
    ''' whose Name equals that number, runs ProjectDbSj for it, and then runs that node's SQL. The
    ''' loop below repeats this and ends only when no criterion matches the number read. Progress
    ''' therefore depends on each node's statements changing prj_project.no; the flags in
    ''' ProjectDbSj keep the guarded fixes from running twice.
    ''' </summary>
    Private Sub UpdataData(ByVal g_db As DbClass, ByVal doc As Document)

        Dim sql = "select no from prj_project"
        Dim ds As New DataSet
        Dim xmlDoc As Xml.XmlDocument = Nothing
        ' The "\..\" steps from the assembly file name up to its folder, so the file read is
        ' <assembly folder>\Data\Default\DbSJ.xml.
        Dim xmlPath As String = System.Reflection.Assembly.GetExecutingAssembly.Location() + "\..\Data\Default\" + classname + ".xml"

        g_db.SqlParameters.Clear()
        g_db.QueryInterfacePara(sql, ds)
        If Not ds Is Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            noStr = ds.Tables(0).Rows(0)("no")
            xmlDoc = docConfig.loadXml(xmlPath)
            ShapeNode = xmlDoc.SelectSingleNode("//criterion[@Name='" + noStr + "']")
            If ShapeNode IsNot Nothing Then
                ' The data fixes run before the node's own SQL, so they see the schema as it was
                ' before that node's statements.
                ProjectDbSj(noStr, g_db, doc)
                execNodeXml(ShapeNode, g_db)
            Else
                ' A first number with no criterion means the project needs no script step, and
                ' nothing is run.
                Exit Sub
            End If
        Else
            Exit Sub
        End If
        Do While True
            g_db.SqlParameters.Clear()
            g_db.QueryInterfacePara(sql, ds)
            If Not ds Is Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                noStr = ds.Tables(0).Rows(0)("no")
                ShapeNode = xmlDoc.SelectSingleNode("//criterion[@Name='" + noStr + "']")
                If ShapeNode IsNot Nothing Then
                    ProjectDbSj(noStr, g_db, doc)
                    execNodeXml(ShapeNode, g_db)
                Else
                    Exit Sub
                End If
            End If
        Loop
    End Sub
    '对于已有项目的数据处理
    Public Sub ProjectDbSj(ByVal nostr As String, ByVal g_db As DbClass, ByVal doc As Document)
        '钢筋规则模式
        If nostr = "3.0.8.2" Then
            ' Each block below fires only when nostr equals one of its listed numbers, so one call
            ' normally does the fixes for a single version. The blocks run in source order, not
            ' version order, and SjCountName runs last for every number.
            If IsGjAdd = False Then
                IsGjAdd = True
                RebarGJAdd(g_db)
            End If
        End If
        '钢筋表添加
        If nostr = "3.0.0.7" Then
            ' Seeds pub_rebar with its three starting nodes. AddPub_rebar does nothing when the
            ' table already has rows.
            AddPub_rebar(g_db)
        End If
        '构件数据更新
        If nostr = "3.0.7.2" Then
            If IsSjNode = False Then
                ' mindb is the source and g_db the target. True also adds the zs, bz and wg
                ' columns that the eight-value insert in InsertZdyGJ needs.
                InsertZdyGJ(mindb, g_db, True, doc)
            End If

        End If

        '更新钢筋构件参数中的所带箍筋参数（gjzs_true，gjzs）
        If nostr = "3.0.4.1" OrElse nostr = "3.0.4.2" Then
            If IsGjzsUpgraded = False Then
                IsGjzsUpgraded = True
                ' Both gjzs instance tables are dropped and recreated with the extra isEdit,
                ' linexh1 and dfb1 columns. Their contents are then rebuilt from the rebar
                ' property rows below.
                Dim strSql As String = "drop table gj_ins_gjzs_cjinfo"
                g_db.SqlParameters.Clear()
                g_db.ExecSQLPara(strSql, True)

                strSql = "drop table gj_ins_gjzs_gjinfo"
                g_db.SqlParameters.Clear()
                g_db.ExecSQLPara(strSql, True)

                Dim gj As New PolegjzsClass
                Dim ds As DataSet = Nothing
                strSql = "create table gj_ins_gjzs_cjinfo (pid int not null,id int null,linexh nvarchar(10) null,dfb float null,info nvarchar(15) null,isjj int null,isEdit int null,linexh1 nvarchar(10) null,dfb1 float null)"
                g_db.SqlParameters.Clear()
                g_db.ExecSQLPara(strSql, True, Nothing)

                strSql = "create table gj_ins_gjzs_gjinfo (pid int not null,cjxh nvarchar(100) null,info nvarchar(15) null,ishxg int null,isEdit int null)"
                g_db.SqlParameters.Clear()
                g_db.ExecSQLPara(strSql, True, Nothing)

                ' Each row pairs one component instance with one of its four hoop properties, its
                ' value, and the Revit id of its public item.
                strSql = "select a.id,b.name,b.value,c.revitId from ins_cpt_item a, ins_cpt_item_rebar_property b,pub_cpt_item c where a.id=b.pid and (b.name ='gjzs' or b.name='gjzs_true' or b.name='hxqzs' or b.name='hxqzs_true')and a.pub_id=c.id"
                g_db.SqlParameters.Clear()
                g_db.QueryInterfacePara(strSql, ds, Nothing)
                If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Exit Sub
                For i = 0 To ds.Tables(0).Rows.Count - 1
                    Dim dr As DataRow = ds.Tables(0).Rows(i)
                    Dim revitId As String = dr("revitId").ToString
                    If revitId Is Nothing OrElse revitId = "" Then Continue For
                    If Not IsNumeric(revitId) Then Continue For
                    Dim value As String = dr("value").ToString
                    If value Is Nothing OrElse value = "" Then Continue For
                    If Not IsNumeric(value) Then Continue For
                    ' The revitId must resolve in the open Revit document to a FamilySymbol (a
                    ' type, not a placed instance), or the row is skipped. The value must be
                    ' numeric because it becomes the id passed to SaveIns.
                    Dim elem As Element = doc.GetElement(New ElementId(CInt(revitId)))
                    If elem Is Nothing Then Continue For
                    If TypeOf elem Is FamilySymbol = False Then Continue For
                    Dim cpt_Id As Integer = CInt(dr("id").ToString)
                    Dim Id As Integer = CInt(value)
                    Dim name As String = dr("name").ToString
                    Dim gjshow As Boolean = True
                    Dim gjordercol As Integer = 0
                    ' gjzs and gjzs_true are shown with order column 0; hxqzs and hxqzs_true are
                    ' hidden with order column 1. A name containing "true" sets isunExpand to
                    ' False. So "hxqzs_true" gives shown False, order 1 and isunExpand False.
                    If name = "gjzs_true" OrElse name = "gjzs" Then
                        gjshow = True
                        gjordercol = 0
                    Else
                        gjshow = False
                        gjordercol = 1
                    End If
                    Dim isunExpand As Boolean = True
                    If name.Contains("true") = True Then isunExpand = False
                    ' One PolegjzsClass object serves every row, so init must run before each
                    ' SaveIns to load that row's component and element.
                    gj.init(cpt_Id, cpt_Id, elem, isunExpand, gjordercol)
                    gj.SaveIns(Id, cpt_Id, gjshow, isunExpand, doc)

                Next
            End If
        End If
        '新增计算规则模式
        If nostr = "3.0.5.1" Then
            IsCalcrule = True
            Dim createsql As String = "create table sys_default_userdefine_calcrule(id int,pid int,formula nvarchar(300),description ntext,typename nvarchar(100),countitem nvarchar(300), method nvarchar(300))"
            g_db.ExecSQLPara(createsql, True)
            createsql = "create table ins_cpt_userdefine_calcrule(id int,pid int,formula nvarchar(300),description ntext,typename nvarchar(100),countitem nvarchar(300), method nvarchar(300))"
            g_db.ExecSQLPara(createsql, True)
            DbSj3051(g_db, mindb)
        End If
        '更新灌注桩的计算规则
        If nostr = "3.0.5.6" OrElse nostr = "3.0.6.1" OrElse nostr = "4.1.2.2" Then
            ' No flag guards this call, so UpdateGjzs reruns at each of these three versions, each
            ' time replacing the default hoop data again.
            UpdateGjzs(mindb, g_db)
        End If
        '更新计算规则的条数为项目
        If (nostr = "3.0.5.9" OrElse nostr = "3.0.6.3") AndAlso IsCalcrule = False Then
            DbSj3051(g_db, mindb)
        End If
        '内外墙柱的计算规则
        If nostr = "3.0.7.8" Then
            ' Refreshes the item names stored in the user-defined calcrule rows from
            ' pub_cpt_count.
            DbSj3078(g_db, mindb)
        End If
        If (nostr = "3.0.6.4" OrElse nostr = "3.0.6.5" OrElse nostr = "3.0.8.0" OrElse nostr = "3.0.8.4" OrElse nostr = "3.0.9.4" OrElse nostr = "4.1.0.9") AndAlso IsSj3064 = False Then
            IsSj3064 = True
            ' The flag is set before the call, so a failure inside DbSj3064 still keeps the later
            ' versions from trying again.
            DbSj3064(g_db, mindb)
        End If
        If nostr = "3.0.6.6" Then
            '将钢筋表中fid小于0的lb添加上
            DbSj3065(g_db)
        End If
        If nostr = "3.0.6.7" Then
            ' Renames count items of several foundation, roof and step types in three detail
            ' tables.
            DbSj3067(g_db)
        End If
        If (nostr = "3.0.7.3" OrElse nostr = "3.0.7.4" OrElse nostr = "3.0.7.5") AndAlso IsUpgrade3073Done = False Then
            IsUpgrade3073Done = True
            DbSj3073(g_db, mindb)
        End If
        If nostr = "4.1.1.9" Then
            ' Inserts a separator into one floor-area formula.
            DbSj4119(g_db)
        End If
        '更新之前的数据表
        SjCountName(nostr)
    End Sub

    '更新计算规则
    Public Sub CalcRuleSj(ByRef formulaSysCol As Collection, ByRef formulaInsCol As Collection, ByVal mindb As DbClass)
        '判断系统中的计算规则有没有被修改,从数据库更新表sys_default_calcrule_model_upgrade
        '计算规则内容Id、模式Id,表达式字符串
        Dim selectsql As String = "select * from sys_default_calcrule_model_upgrade"
        ' Fills formulaSysCol from mindb's upgrade table, with the key "pid,model" mapping to the
        ' formula; for example pid 12, model 3 gives key "12,3". formulaInsCol is replaced with a
        ' new Collection keyed by the pid of the project's ins_cpt_calcrule rows, mapping to their
        ' model. In both collections the first row per key wins.
        Dim ds As New DataSet
        mindb.SqlParameters.Clear()
        mindb.QueryInterfacePara(selectsql, ds)
        If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then
            For Each dr As DataRow In ds.Tables(0).Rows
                Dim id As String = dr("pid").ToString

                Dim formula As String = dr("formula").ToString
                Dim model As String = dr("model").ToString
                Dim idstr As String = id + "," + model
                If formulaSysCol.Contains(idstr) = False Then
                    formulaSysCol.Add(formula, idstr)
                End If
            Next
        End If
        '项目
        selectsql = "select * from ins_cpt_calcrule"
        ds = Nothing
        ' This project query uses the shared SqlDbOperating.g_db, not a parameter.
        SqlDbOperating.g_db.SqlParameters.Clear()
        SqlDbOperating.g_db.QueryInterfacePara(selectsql, ds)
        formulaInsCol = New Collection
        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
            For Each dr As DataRow In ds.Tables(0).Rows
                Dim id As String = dr("pid").ToString

                Dim model As String = dr("model").ToString
                If formulaInsCol.Contains(id) = False Then
                    formulaInsCol.Add(model, id)
                End If
            Next
        End If

    End Sub
    '获取扣减关系的表达式
    Public Sub GetCalcRuleValue(ByVal value As String, ByVal keyList As List(Of String), ByVal sysformula As String, ByRef newformula As String)
        If value = "无扣减" Then Return
        Dim svalue As String
        If value.Contains("(") AndAlso value.Contains(")") Then
            svalue = value.Substring(value.IndexOf("("), value.LastIndexOf(")") - value.IndexOf("(") + 1)
            value = value.Replace(svalue, "")
        End If
        For Each str As String In keyList
            If str.Contains(value) Then
                Dim _list As List(Of String) = str.Split("/").ToList

            End If
        Next

    End Sub
    '更新灌注桩的计算规则
    Public Sub UpdateGjzs(ByVal Main_db As DbClass, ByVal g_db As DbClass)
        ' Replaces the default hoop-shape data in g_db with the main database's copy. For every id
        ' in the main gj_gjzs_defaultinfo, the matching project rows are deleted: by id in that
        ' table and by pid in the three detail tables. Then every main row of all four tables is
        ' inserted. Project rows whose ids are not in the main table survive.
        Dim list As List(Of String) = New List(Of String)
        list.Add("gj_gjzs_defaultinfo")
        list.Add("gj_gjzs_defaulgjtinfo")
        list.Add("gj_gjzs_Defaultcjinfo")
        list.Add("gj_gjzs_Defaultjminfo")
        Dim strSql As String = "Select * from gj_gjzs_defaultinfo"
        Dim ds As New DataSet
        Main_db.QueryInterfacePara(strSql, ds, "")
        ' If the main database has no default info rows, nothing is deleted or copied.
        If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Exit Sub
        For Each dr As DataRow In ds.Tables(0).Rows
            Dim id As String = dr("id").ToString
            For Each str As String In list
                Dim pid As String = "id"
                If str <> "gj_gjzs_defaultinfo" Then
                    pid = "pid"
                End If
                strSql = "delete from " & str & " where " & pid & "=?"
                g_db.SqlParameters.Clear()
                g_db.SqlParameters.Add(id)
                g_db.ExecSQLPara(strSql, True)
            Next
        Next
        For Each str As String In list
            strSql = "select * from " & str
            ds = New DataSet
            Main_db.QueryInterfacePara(strSql, ds, "")
            If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Continue For
            For Each dr As DataRow In ds.Tables(0).Rows
                Dim s As String = ""
                g_db.SqlParameters.Clear()
                ' Every column is copied as text in position order, so both databases must have
                ' the same column order for each table.
                For i = 0 To dr.ItemArray.Length - 1
                    s = s & "?,"
                    g_db.SqlParameters.Add(dr(i).ToString)
                Next
                If s IsNot Nothing AndAlso s <> "" Then
                    s = s.TrimEnd(",")
                End If
                strSql = "insert into " & str & " values(" & s & ")"
                g_db.ExecSQLPara(strSql, True)
            Next
        Next

    End Sub


    ''' <summary>
    ''' Refreshes two calc-method tables. sys_default_calc_method comes from mindb, and
    ''' ins_cpt_calc_method comes from the rule file named by prj_project.rulename. Every copied
    ''' value has trailing whitespace trimmed.
    ''' </summary>
    Private Sub DbSj3073(ByVal g_db As DbClass, ByVal mindb As DbClass)
        '更新参数计算规则表
        Dim strSql As String = ""
        Dim ds As New DataSet
        ' The delete runs before mindb is read, so if mindb returns no rows the project table is
        ' left empty.
        strSql = "delete from sys_default_calc_method"
        g_db.ExecSQLPara(strSql, True)
        strSql = "select * from sys_default_calc_method"
        mindb.QueryInterfacePara(strSql, ds, "")
        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
            For Each dr As DataRow In ds.Tables(0).Rows
                Dim id As String = dr("id").ToString.TrimEnd
                Dim typename As String = dr("typename").ToString.TrimEnd
                Dim rulename As String = dr("rulename").ToString.TrimEnd
                Dim rulecontent As String = dr("rulecontent").ToString.TrimEnd
                Dim mode As String = dr("mode").ToString.TrimEnd
                Dim desp As String = dr("desp").ToString.TrimEnd
                Dim remark As String = dr("remark").ToString.TrimEnd
                strSql = "insert into sys_default_calc_method values(?,?,?,?,?,?,?)"
                g_db.SqlParameters.Clear()
                g_db.SqlParameters.Add(id)
                g_db.SqlParameters.Add(typename)
                g_db.SqlParameters.Add(rulename)
                g_db.SqlParameters.Add(rulecontent)
                g_db.SqlParameters.Add(mode)
                g_db.SqlParameters.Add(desp)
                g_db.SqlParameters.Add(remark)
                g_db.ExecSQLPara(strSql, True)
            Next
        End If
        strSql = "select * from prj_project"
        ds = Nothing
        g_db.QueryInterfacePara(strSql, ds, "")
        If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Exit Sub
        Dim rulename1 As String = ds.Tables(0).Rows(0)("rulename").ToString
        Dim dir = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location())
        ' A rule name R gives <assembly folder>\CCalcRule\R.cr.
        dir = dir + "\CCalcRule\" + rulename1 + ".cr"
        ' Without the rule file, ins_cpt_calc_method is left untouched, because its delete happens
        ' only after this check.
        If System.IO.File.Exists(dir) = False Then Exit Sub
        Dim md As New DbClass
        md.DbLogin(dir, "<db-password>")
        strSql = "delete from ins_cpt_calc_method"
        g_db.ExecSQLPara(strSql, True)
        strSql = "select * from ins_cpt_calc_method"
        md.QueryInterfacePara(strSql, ds, "")
        ' The rule-file connection is released as soon as its rows are read; the inserts below go
        ' only to g_db.
        md.Dispose()
        ' ins_cpt_calc_method was already emptied above. A rule file without rows leaves it
        ' empty.
        If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Exit Sub
        For Each dr As DataRow In ds.Tables(0).Rows
            Dim id As String = dr("id").ToString.TrimEnd
            Dim typename As String = dr("typename").ToString.TrimEnd
            Dim rulename As String = dr("rulename").ToString.TrimEnd
            Dim rulecontent As String = dr("rulecontent").ToString.TrimEnd
            Dim mode As String = dr("mode").ToString.TrimEnd
            Dim desp As String = dr("desp").ToString.TrimEnd
            Dim remark As String = dr("remark").ToString.TrimEnd
            strSql = "insert into ins_cpt_calc_method values(?,?,?,?,?,?,?)"
            g_db.SqlParameters.Clear()
            g_db.SqlParameters.Add(id)
            g_db.SqlParameters.Add(typename)
            g_db.SqlParameters.Add(rulename)
            g_db.SqlParameters.Add(rulecontent)
            g_db.SqlParameters.Add(mode)
            g_db.SqlParameters.Add(desp)
            g_db.SqlParameters.Add(remark)
            g_db.ExecSQLPara(strSql, True)
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds ins_cpt_userdefine_calcrule from the project's rule file, then refreshes
    ''' sys_default_userdefine_calcrule through DbSj3064. Column index 2 is formula, by the table
    ''' layout created in ProjectDbSj. It is replaced with the system formula when the project's
    ''' model for that pid has an entry in the upgrade table.
    ''' </summary>
    Private Sub DbSj3051(ByVal g_db As DbClass, ByVal mindb As DbClass)
        '更新计算规则表
        Dim formulaSysCol As New Collection
        Dim formulaInsCol As New Collection
        CalcRuleSj(formulaSysCol, formulaInsCol, mindb)
        Dim strSql As String = ""
        Dim ds As New DataSet
        strSql = "delete from ins_cpt_userdefine_calcrule"
        ' The project table is emptied before the rule file is checked. With no project row or no
        ' .cr file it stays empty, and Exit Sub also skips the DbSj3064 call at the end.
        g_db.ExecSQLPara(strSql, True)
        strSql = "select * from prj_project"
        ds = Nothing
        g_db.QueryInterfacePara(strSql, ds, "")
        If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Exit Sub
        Dim rulename As String = ds.Tables(0).Rows(0)("rulename").ToString
        Dim dir = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location())
        dir = dir + "\CCalcRule\" + rulename + ".cr"
        If System.IO.File.Exists(dir) = False Then Exit Sub
        Dim md As New DbClass
        md.DbLogin(dir, "<db-password>")
        Dim ruleDs As DataSet = Nothing
        Dim tableList As New List(Of String)
        tableList.Add("ins_cpt_userdefine_calcrule")

        For Each str As String In tableList
            ruleDs = Nothing
            strSql = "select * from " & str
            md.QueryInterfacePara(strSql, ruleDs, "")
            If ruleDs Is Nothing OrElse ruleDs.Tables.Count = 0 OrElse ruleDs.Tables(0).Rows.Count = 0 Then Continue For

            For Each dr As DataRow In ruleDs.Tables(0).Rows
                Dim id As String = dr("pid").ToString
                Dim values As String = ""
                g_db.SqlParameters.Clear()
                For i = 0 To dr.ItemArray.Count - 1
                    ' Example: a rule row with pid 7, where the project's ins_cpt_calcrule gives
                    ' model "2" for pid 7. If key "7,2" exists in formulaSysCol, that formula is
                    ' inserted instead of the rule file's. With no model or no such key, the rule
                    ' file's own formula is kept.
                    If i = 2 Then
                        Dim modelid As String = ""
                        If formulaInsCol.Contains(id) Then
                            modelid = formulaInsCol(id).ToString
                        Else
                            values += ",?"
                            g_db.SqlParameters.Add(dr(i).ToString)
                            ' Continue For here moves on to the next column, because the column
                            ' loop is the innermost For.
                            Continue For
                        End If
                        Dim idstr As String = id + "," + modelid
                        If formulaSysCol.Contains(idstr) Then
                            values += ",?"
                            g_db.SqlParameters.Add(formulaSysCol(idstr).ToString)
                        Else
                            values += ",?"
                            g_db.SqlParameters.Add(dr(i).ToString)
                        End If
                    Else
                        values += ",?"
                        g_db.SqlParameters.Add(dr(i).ToString)
                    End If
                Next
                If values Is Nothing OrElse values = "" Then Continue For
                ' The values text is built with a leading comma (",?,?,?"), which is removed here
                ' to give "?,?,?".
                values = values.TrimStart(",")
                strSql = "insert into " & str + " values(" & values & ")"

                g_db.ExecSQLPara(strSql, True)
            Next
        Next
        md.Dispose()
        DbSj3064(g_db, mindb) '新增计算规则-->更新公式的参数
    End Sub

    ''' <summary>
    ''' Sets countitem of each user-defined calcrule row to the name of the pub_cpt_count row whose
    ''' id equals its pid. For example, pid 832 gets '保温体积(到板底)', which UpdateTable inserts. Rows
    ''' whose pid has no count item are left unchanged.
    ''' </summary>
    Private Sub DbSj3078(ByVal g_db As DbClass, ByVal mindb As DbClass)
        Dim strsql As String = "select * from pub_cpt_count"
        Dim ds As New DataSet
        g_db.QueryInterfacePara(strsql, ds, "查询计算项目表不成功")

        Dim col As New Collection
        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
            For Each dr As DataRow In ds.Tables(0).Rows
                Dim id As String = dr("id").ToString
                Dim name As String = dr("name").ToString
                If col.Contains(id) = False Then
                    col.Add(name, id)
                End If
            Next
        End If
        strsql = "select * from ins_cpt_userdefine_calcrule"
        ds = Nothing
        g_db.QueryInterfacePara(strsql, ds, "查询计算规则表不成功")
        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
            For Each dr As DataRow In ds.Tables(0).Rows
                Dim id As String = dr("id").ToString
                Dim pid As String = dr("pid").ToString
                If col.Contains(pid) = False Then
                    Continue For
                End If
                Dim countname As String = col(pid).ToString
                strsql = "update ins_cpt_userdefine_calcrule set countitem=? where id=?"
                g_db.SqlParameters.Clear()
                g_db.SqlParameters.Add(countname)
                g_db.SqlParameters.Add(id)
                g_db.ExecSQLPara(strsql, True)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Replaces sys_default_userdefine_calcrule with mindb's rows, column by column as text. The
    ''' delete comes first, so an empty or unreadable source leaves the table empty.
    ''' </summary>
    Private Sub DbSj3064(ByVal g_db As DbClass, ByVal mindb As DbClass)
        Dim strSql As String = ""
        Dim ds As New DataSet
        strSql = "delete from sys_default_userdefine_calcrule"
        g_db.ExecSQLPara(strSql, True)

        ds = Nothing
        strSql = "select * from sys_default_userdefine_calcrule"
        mindb.QueryInterfacePara(strSql, ds, "")
        If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Exit Sub
        For Each dr As DataRow In ds.Tables(0).Rows
            Dim values As String = ""
            g_db.SqlParameters.Clear()
            For i = 0 To dr.ItemArray.Count - 1
                values += ",?"
                g_db.SqlParameters.Add(dr(i).ToString)
            Next
            If values Is Nothing OrElse values = "" Then Continue For
            values = values.TrimStart(",")
            strSql = "insert into sys_default_userdefine_calcrule values(" & values & ")"

            g_db.ExecSQLPara(strSql, True)
        Next


    End Sub

    '数据库3。0。6。6，将钢筋表中fid小于0的lb添加上
    Private Sub DbSj3065(ByVal g_db As DbClass)
        ' Fills lb on rebar result rows with negative fid, looking it up by gh in the rebar type
        ' collection. Rows whose gh is not in the collection keep their lb.
        Dim gjTypeCol As Collection = PublicDataProcessing.RebarDBClass.NewGetGJTypeCol() '获取钢筋类型集合
        Dim strsql As String = "select * from gj_compute_result where fid<0"
        Dim ds As DataSet = Nothing
        g_db.SqlParameters.Clear()

        g_db.QueryInterfacePara(strsql, ds, "")
        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
            For Each dr As DataRow In ds.Tables(0).Rows
                Dim gh As String = dr("gh").ToString
                If gjTypeCol.Contains(gh) = False Then
                    Continue For
                End If
                Dim lb As String = gjTypeCol(gh).ToString
                strsql = "update gj_compute_result set lb=? where id=?"
                g_db.SqlParameters.Clear()
                g_db.SqlParameters.Add(lb)
                g_db.SqlParameters.Add(dr("id").ToString)
                g_db.ExecSQLPara(strsql, True)
            Next
        End If
    End Sub
    '3.0.6.7
    Private Sub DbSj3067(ByVal g_db As DbClass)
        ' Keys are class name + old count item, joined with no separator, and values are the new
        ' item names. For example, a 集水井 row with countitem 清单土方体积 becomes 集水井土方体积(不含工作面). The
        ' same map is applied to three tables. Rows of other types, or with items not listed, are
        ' untouched.
        Dim d As New Dictionary(Of String, String)
        d.Add("条形基础(桩承台)条基清单土方体积", "条基土方体积(不含工作面)")
        d.Add("条形基础(桩承台)条基定额土方体积", "条基土方体积(含工作面)")
        d.Add("条形基础(桩承台)清单回填土", "回填土(不含工作面)")
        d.Add("条形基础(桩承台)定额回填土", "回填土(含工作面)")
        d.Add("条形基础(桩承台)土方外运", "土方外运(含工作面)")
        d.Add("独立基础(桩承台)内侧壁防水", "侧壁防水面积")
        d.Add("独立基础(桩承台)独基清单土方体积", "独基土方体积(不含工作面)")
        d.Add("独立基础(桩承台)独基定额土方体积", "独基土方体积(含工作面)")
        d.Add("独立基础(桩承台)清单回填土", "回填土(不含工作面)")
        d.Add("独立基础(桩承台)定额回填土", "回填土(含工作面)")
        d.Add("独立基础(桩承台)土方外运", "土方外运(含工作面)")
        d.Add("筏板基础内侧壁防水", "侧壁防水面积")
        d.Add("筏板基础定额土方回填", "回填土(含工作面)")
        d.Add("筏板基础清单土方回填", "回填土(不含工作面)")
        d.Add("筏板基础满基清单土方体积", "满基土方体积(不含工作面)")
        d.Add("筏板基础满基定额土方体积", "满基土方体积(含工作面)")
        d.Add("筏板基础土方外运", "土方外运(含工作面)")
        d.Add("基础梁内侧壁防水", "侧壁防水面积")
        d.Add("基础梁基础梁清单土方体积", "基础梁土方体积(不含工作面)")
        d.Add("基础梁基础梁定额土方体积", "基础梁土方体积(含工作面)")
        d.Add("基础梁清单回填土", "回填土(不含工作面)")
        d.Add("基础梁定额回填土", "回填土(含工作面)")
        d.Add("基础梁土方外运", "土方外运(含工作面)")
        d.Add("集水井清单土方体积", "集水井土方体积(不含工作面)")
        d.Add("集水井定额土方体积", "集水井土方体积(含工作面)")
        d.Add("集水井清单土方回填", "回填土(不含工作面)")
        d.Add("集水井清定额土方回填", "回填土(含工作面)")
        d.Add("集水井土方外运", "土方外运(含工作面)")
        d.Add("屋面装饰平铺层面积", "屋面平面面积")
        d.Add("屋面装饰卷起层面积", "防水层面积(含卷起)")
        d.Add("台阶台阶体积一(附加尺寸：厚度)", "台阶体积一(附加尺寸：混凝土厚度)")
        d.Add("台阶台阶展开面积", "台阶展开面积")

        ' The WHERE on b.typename drops rows with no matching class, so the left join acts like an
        ' inner join here.
        Dim strsql As String = "select a.id,a.pid,a.countitem,b.typename from  sys_cpt_zdy_detail a left join  pub_cpt_class b on a.pid=b.id where b.typename in('条形基础(桩承台)','独立基础(桩承台)','筏板基础','基础梁','集水井','屋面装饰','台阶')"
        Dim ds As New DataSet
        g_db.SqlParameters.Clear()
        g_db.QueryInterfacePara(strsql, ds, "")
        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
            For Each dr As DataRow In ds.Tables(0).Rows
                Dim typeName As String = dr("typename").ToString
                Dim countItem As String = dr("countitem").ToString
                Dim id As String = dr("id").ToString
                If d.ContainsKey(typeName + countItem) Then
                    strsql = "update sys_cpt_zdy_detail set countitem =? where id=?"
                    g_db.SqlParameters.Clear()
                    g_db.SqlParameters.Add(d(typeName + countItem))
                    g_db.SqlParameters.Add(id)
                    g_db.ExecSQLPara(strsql, True)
                End If
            Next
        End If
        strsql = "select a.id,a.pid,a.countitem,b.typename from  sys_cpt_item_detail a left join  pub_cpt_class b on a.pid=b.id where b.typename in('条形基础(桩承台)','独立基础(桩承台)','筏板基础','基础梁','集水井','屋面装饰','台阶')"
        ds = New DataSet
        g_db.SqlParameters.Clear()
        g_db.QueryInterfacePara(strsql, ds, "")
        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
            For Each dr As DataRow In ds.Tables(0).Rows
                Dim typeName As String = dr("typename").ToString
                Dim countItem As String = dr("countitem").ToString
                Dim id As String = dr("id").ToString
                If d.ContainsKey(typeName + countItem) Then
                    strsql = "update sys_cpt_item_detail set countitem =? where id=?"
                    g_db.SqlParameters.Clear()
                    g_db.SqlParameters.Add(d(typeName + countItem))
                    g_db.SqlParameters.Add(id)
                    g_db.ExecSQLPara(strsql, True)
                End If
            Next
        End If
        ' pub_cpt_item_detail reaches its class through pub_cpt_item, as in SjCountParmate.
        strsql = "select a.id,b.pid,a.countitem,c.typename from  pub_cpt_item_detail a left join  pub_cpt_item b on a.pid=b.id left join  pub_cpt_class c on c.id=b.pid where c.typename in('条形基础(桩承台)','独立基础(桩承台)','筏板基础','基础梁','集水井','屋面装饰','台阶')"
        ds = New DataSet
        g_db.SqlParameters.Clear()
        g_db.QueryInterfacePara(strsql, ds, "")
        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
            For Each dr As DataRow In ds.Tables(0).Rows
                Dim typeName As String = dr("typename").ToString
                Dim countItem As String = dr("countitem").ToString
                Dim id As String = dr("id").ToString
                If d.ContainsKey(typeName + countItem) Then
                    strsql = "update pub_cpt_item_detail set countitem =? where id=?"
                    g_db.SqlParameters.Clear()
                    g_db.SqlParameters.Add(d(typeName + countItem))
                    g_db.SqlParameters.Add(id)
                    g_db.ExecSQLPara(strsql, True)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the custom rebar shape tables of print_gb from out_gb. The calculation text (jsj),
    ''' wg and zs come from 单根钢筋样式.xml when the shape name is there, and bz notes already entered in
    ''' the project are kept. Rows with id (or pid) of 10000 and above are kept; everything below
    ''' that is replaced. Each rebuilt shape then has its rebar results recomputed through
    ''' UpdataNodeRebarJsj.
    ''' </summary>
    Public Sub InsertZdyGJ(ByVal out_gb As DbClass, ByVal print_gb As DbClass, ByVal b As Boolean, ByVal doc As Document)
        IsSjNode = True
        If docConfig Is Nothing Then
            docConfig = New docConfigLib
        End If
        Dim jssCol As New Collection   '计算式
        Dim wgCol As New Collection
        Dim zsCol As New Collection
        Dim filepath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location()) + "\GjConfig\单根钢筋样式.xml"
        Dim XmlDoc As Xml.XmlDocument = docConfig.loadXml(filepath)
        If XmlDoc IsNot Nothing Then
            Dim docRoot As Xml.XmlElement = XmlDoc.DocumentElement()
            Dim mlist As Xml.XmlNodeList = docRoot.GetElementsByTagName("criterion")
            For i As Integer = 0 To mlist.Count - 1
                Dim mNode As Xml.XmlElement = mlist.Item(i)
                ' Name goes through CInt and back to text, so "007" becomes "7" and matches shape
                ' names stored as plain numbers. A non-numeric Name throws.
                Dim Name As String = CInt(mNode.GetAttribute("Name")).ToString
                Dim jss As String = mNode.GetAttribute("jss")
                Dim wg As String = mNode.GetAttribute("wg")
                Dim zs As String = mNode.GetAttribute("zs")
                ' If two criteria share a Name, the first one's attributes are kept.
                If jssCol.Contains(Name) = False Then
                    jssCol.Add(jss, Name)
                End If
                If wgCol.Contains(Name) = False Then
                    wgCol.Add(wg, Name)
                End If
                If zsCol.Contains(Name) = False Then
                    zsCol.Add(zs, Name)
                End If
            Next
        End If
        Dim sqlList As New List(Of String)
        If b Then
            ' Adds the three columns in the order zs, bz, wg, which is the order the eight-value
            ' insert below relies on.
            sqlList.Add("alter table pub_cpt_zdygjname add column zs nvarchar(50)")
            sqlList.Add("alter table pub_cpt_zdygjname add column bz nvarchar(50)")
            sqlList.Add("alter table pub_cpt_zdygjname add column wg nvarchar(50)")
            For Each createTableSql As String In sqlList
                print_gb.SqlParameters.Clear()
                print_gb.ExecSQLPara(createTableSql, True)
            Next
        End If
        sqlList.Clear()
        sqlList.Add("pub_cpt_zdygjname")
        sqlList.Add("pub_cpt_ZDYgjgraphy")
        sqlList.Add("pub_cpt_ZDYgjccline")
        sqlList.Add("pub_cpt_ZDYgjblname")
        Dim strSql As String = ""
        Dim ds As New DataSet
        ' bz is read from the project before the delete below, so notes already entered survive
        ' the reload. The filter bz<>'' also leaves out NULL values.
        strSql = "select * from pub_cpt_zdygjname where bz<>''"
        ' The notes are read through SqlDbOperating.g_db, not print_gb, so both must refer to the
        ' same project.
        SqlDbOperating.g_db.SqlParameters.Clear()
        SqlDbOperating.g_db.QueryInterfacePara(strSql, ds)
        Dim bzCol As New Collection
        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            For Each dr As DataRow In ds.Tables(0).Rows
                Dim name As String = dr("name")
                If bzCol.Contains(name) = False Then
                    bzCol.Add(CStr(dr("bz")), name)
                End If
            Next
        End If
        'delete--
        For Each tableName As String In sqlList
            strSql = "delete from " + tableName
            If tableName = "pub_cpt_zdygjname" Then
                ' pub_cpt_zdygjname is keyed by id, and the three child tables by pid, which
                ' refers to that id.
                strSql = strSql + " where id<10000"
            Else
                strSql = strSql + " where pid<10000"
            End If
            print_gb.SqlParameters.Clear()
            print_gb.ExecSQLPara(strSql, True)
        Next
        'insert--
        For Each tableName As String In sqlList
            If tableName = "pub_cpt_zdygjname" Then
                ' The name table is filled later, row by row, so its values can be merged with the
                ' XML and the saved notes.
                Continue For
            End If
            ds = New DataSet
            strSql = "select * from " + tableName
            out_gb.SqlParameters.Clear()
            out_gb.QueryInterfacePara(strSql, ds, "")
            If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Continue For
            For Each dr As DataRow In ds.Tables(0).Rows
                Dim s As String = ""
                print_gb.SqlParameters.Clear()
                For i = 0 To dr.ItemArray.Length - 1
                    Dim sValue As String = dr(i)
                    s = s & "?,"
                    print_gb.SqlParameters.Add(sValue)
                Next
                If s Is Nothing OrElse s = "" Then Continue For
                s = s.TrimEnd(",")
                s = "insert into " + tableName + " values(" + s + ")"
                print_gb.ExecSQLPara(s, True)
            Next
        Next
        ds = New DataSet
        strSql = "select * from pub_cpt_zdygjname"
        out_gb.SqlParameters.Clear()
        out_gb.QueryInterfacePara(strSql, ds, "")
        If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Exit Sub
        ' Inserted values, in column order: id, name, 0, jsj (the XML value replaces out_gb's when
        ' the name is found), ishoop, zs, bz, wg. Missing entries become "".
        For Each dr As DataRow In ds.Tables(0).Rows
            Dim id As String = dr("id")
            Dim name As String = dr("name")
            Dim jsjzj As Integer = 0
            Dim jsj As String = dr("jsj")
            Dim ishoop As String = dr("ishoop")
            If jssCol.Contains(name) = True Then
                jsj = jssCol(name).ToString
            End If
            Dim wg As String = ""
            If wgCol.Contains(name) Then
                wg = wgCol(name).ToString
            End If
            Dim bz As String = ""
            If bzCol.Contains(name) Then
                bz = bzCol(name).ToString
            End If
            Dim zs As String = ""
            If zsCol.Contains(name) Then
                zs = zsCol(name).ToString
            End If
            strSql = "insert into pub_cpt_zdygjname values(?,?,?,?,?,?,?,?)"
            print_gb.SqlParameters.Clear()
            print_gb.SqlParameters.Add(id)
            print_gb.SqlParameters.Add(name)
            print_gb.SqlParameters.Add(jsjzj)
            print_gb.SqlParameters.Add(jsj)
            print_gb.SqlParameters.Add(ishoop)
            print_gb.SqlParameters.Add(zs)
            print_gb.SqlParameters.Add(bz)
            print_gb.SqlParameters.Add(wg)
            print_gb.ExecSQLPara(strSql, True)
            ' Called for every shape inserted, with the calculation text just stored.
            UpdataNodeRebarJsj(jsj, name, doc)
        Next
    End Sub
    '按构件更新钢筋表计算式
    Public Sub UpdataNodeRebarJsj(ByVal jsj As String, ByVal th As String, ByVal doc As Document)
        ' Selects the rebar result rows drawn with this shape (th equal to the shape name) whose
        ' gszj does not match jsj. These are joined to gj_dg_item by fid = id-200000, so item id
        ' 200015 matches fid 15. The shape name and jsj are spliced into the SQL text inside
        ' quotes. Each loaded rebar then has Print_hjzl(0) called on it.
        Dim strSql As String = "select a.id,a.th,a.gh,a.zj,a.tx,a.gs,a.dgcd,a.dgzl,a.gjzl,a.zgs,a.hjzl,a.jsj,a.gszj,a.jtgs," & _
            vbCrLf & "        a.jtzs,a.dcjts,a.dcjtcd,a.zhujie,a.djfs,a.pid,a.fid,a.type,a.name,a.lb,a.wqtzz,a.wqtzjss," & _
            vbCrLf & "        b.gjlx,b.gjgl,b.hz,b.jh,b.id as itemid,b.shl,b.hz" & _
            vbCrLf & "        from gj_compute_result as a,gj_dg_item b where a.fid=b.id-200000 and a.th='" + th + "' and a.gszj not like '" + jsj + "'"
        Dim rebarcol As New Collection
        Dim bhCpylcol As Collection = RebarDBClass.GetBHCPLyCol1()
        LoadRebarfromDB(strSql, rebarcol, bhCpylcol, doc)
        For i As Integer = 1 To rebarcol.Count
            Dim rb As NewSteelModule = rebarcol(i)
            rb.Print_hjzl(0)
        Next
    End Sub
    ''' <summary>
    ''' Seeds three rows only when the query gives a table with zero rows: node id 1 under root 0,
    ''' child id 2 under 1, and component id 3 under 2. Any existing row, or a failed query, leaves
    ''' pub_rebar unchanged.
    ''' </summary>
    Public Sub AddPub_rebar(ByVal g_db As DbClass)
        Dim sqlstr As String = "select * from pub_rebar"
        Dim ds As New DataSet
        g_db.QueryInterfacePara(sqlstr, ds)
        If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count > 0 Then
            Exit Sub
        End If
        sqlstr = "insert into pub_rebar values(1,0,'节点1','','','','0')"
        g_db.ExecSQLPara(sqlstr, True)
        sqlstr = "insert into pub_rebar values(2,1,'子节点1','','','','0')"
        g_db.ExecSQLPara(sqlstr, True)
        sqlstr = "insert into pub_rebar values(3,2,'构件1','1','柱','框架柱','0')"
        g_db.ExecSQLPara(sqlstr, True)
    End Sub
    '执行更新数据库的xml
    Public Sub execNodeXml(ByVal node As Xml.XmlNode, ByVal g_db As SqlDB.DbClass)
        ' Each child of the criterion must be an element. Its sqlValue attribute is split on ";"
        ' and the pieces run one at a time. A missing attribute gives "" and runs nothing. A ";"
        ' inside a quoted SQL literal would also split the statement.
        Dim nodeEnumerator As IEnumerator = node.GetEnumerator()
        While nodeEnumerator.MoveNext()
            Dim sqlElement As Xml.XmlElement = nodeEnumerator.Current

            Dim sqlValue As String = sqlElement.GetAttribute("sqlValue")
            Dim sqlList As List(Of String) = sqlValue.Split(";").ToList
            For i = 0 To sqlList.Count - 1
                If sqlList(i) Is Nothing OrElse sqlList(i) = "" Then Continue For
                Dim s As String = sqlList(i).Trim
                g_db.ExecSQLPara(s, True)
            Next
        End While

    End Sub

    ''' <summary>
    ''' Reloads the single-rebar graphic library from GjConfig under the assembly folder.
    ''' </summary>
    Public Sub RebarGJAdd(ByVal g_db As SqlDB.DbClass)
        If (docConfig Is Nothing) Then
            docConfig = New docConfigLib
        End If
        Dim path As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location())
        Add_DG_Raber(g_db, path)
    End Sub
    '添加单根钢筋图形库
    Public Sub Add_DG_Raber(ByVal g_db As DbClass, ByVal path As String)
        If (docConfig Is Nothing) Then
            docConfig = New docConfigLib
        End If

        ' Clears both graphic tables and rebuilds them from the XML. Each Params element under a
        ' criterion gives one gj_dg_graphy row, and each Param under it gives one
        ' gj_dg_graphy_param row that points back to it through graphyid.
        Dim filepath As String = path + "\GjConfig\单根钢筋样式.xml"

        Dim strsql As String = "delete from gj_dg_graphy_param"
        g_db.SqlParameters.Clear()
        g_db.ExecSQLPara(strsql, True, Nothing)

        strsql = "delete from gj_dg_graphy"
        g_db.SqlParameters.Clear()
        g_db.ExecSQLPara(strsql, True, Nothing)

        ' The eight-value gj_dg_graphy insert below needs the wqz column added here.
        strsql = "alter table gj_dg_graphy add wqz nvarchar(500)"
        g_db.ExecSQLPara(strsql, True, Nothing)


        Dim modelXmlDoc As Xml.XmlDocument = docConfig.loadXml(filepath)
        ' If the XML cannot be loaded, both tables stay empty after the deletes above.
        If (modelXmlDoc Is Nothing) Then
            Exit Sub
        End If

        Dim docRoot As Xml.XmlElement = modelXmlDoc.DocumentElement()
        Dim mlist As Xml.XmlNodeList = docRoot.GetElementsByTagName("criterion")

        For m = 0 To mlist.Count - 1
            Dim criterionElement As Xml.XmlElement = mlist.Item(m)

            Dim mParamslist As Xml.XmlNodeList = criterionElement.GetElementsByTagName("Params")
            For mp = 0 To mParamslist.Count - 1
                Dim paramsElement As Xml.XmlElement = mParamslist.Item(mp)
                ' GetElementsByTagName returns Param elements at any depth under this Params
                ' element, not only direct children.
                Dim mParamlist As Xml.XmlNodeList = paramsElement.GetElementsByTagName("Param")
                ' The id is max(id)+1, read again before each insert, so ids rise row by row. A
                ' criterion with two Params elements gets two graphy rows with the same name.
                Dim graphyid As Integer = GetNextGj_dg_graphy_paramId("gj_dg_graphy", g_db)
                Dim name As String = CInt(criterionElement.GetAttribute("Name")).ToString
                Dim jss As String = criterionElement.GetAttribute("jss")
                Dim zs As String = criterionElement.GetAttribute("zs")
                Dim wg As String = criterionElement.GetAttribute("wg")
                Dim wqz As String = criterionElement.GetAttribute("wqz")
                strsql = "insert into gj_dg_graphy values(?,?,?,?,?,?,?,?)"
                g_db.SqlParameters.Clear()
                g_db.SqlParameters.Add(graphyid)
                g_db.SqlParameters.Add(name)
                g_db.SqlParameters.Add("单根钢筋样式/")
                g_db.SqlParameters.Add(jss)
                g_db.SqlParameters.Add(zs)
                g_db.SqlParameters.Add("")
                g_db.SqlParameters.Add(wg)
                g_db.SqlParameters.Add(wqz)
                g_db.ExecSQLPara(strsql, True, Nothing)
                For k As Integer = 0 To mParamlist.Count - 1
                    Dim paramElement As Xml.XmlElement = mParamlist.Item(k)

                    Dim x As String = paramElement.GetAttribute("x")

                    Dim y As String = paramElement.GetAttribute("y")

                    Dim paramname As String = paramElement.GetAttribute("Name")
                    Dim def As String = paramElement.GetAttribute("default")
                    strsql = "insert into gj_dg_graphy_param values(?,?,?,?,?,?)"
                    Dim id As Integer = GetNextGj_dg_graphy_paramId("gj_dg_graphy_param", g_db)
                    g_db.SqlParameters.Clear()
                    g_db.SqlParameters.Add(id)
                    g_db.SqlParameters.Add(graphyid)
                    g_db.SqlParameters.Add(x)
                    g_db.SqlParameters.Add(y)
                    g_db.SqlParameters.Add(def)
                    g_db.SqlParameters.Add(paramname)
                    g_db.ExecSQLPara(strsql, True, Nothing)
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Returns max(id)+1, 1 when the table is empty (max is NULL), or 0 when the query fails. For
    ''' example, a max of 41 gives 42.
    ''' </summary>
    Private Function GetNextGj_dg_graphy_paramId(ByVal tableName As String, ByVal g_db As DbClass) As Integer
        Dim ds As DataSet = Nothing


        Dim strsql As String = ""
        strsql = "select max(id)  from " + tableName
        g_db.SqlParameters.Clear()
        If Not g_db.QueryInterfacePara(strsql, ds, "查询构件实例公共数据表不成功！") Then
            Return 0
        End If
        If IsDBNull(ds.Tables(0).Rows(0)(0)) Then  '表中没有构件信息
            Return 1
        Else
            Return CInt(ds.Tables(0).Rows(0)(0)) + 1
        End If

    End Function

    ''' <summary>
    ''' Reads the formula of the first 楼地面/楼地面面积 row. If it contains 扣柱加门洞开口, a "；" is inserted
    ''' between the two phrases, and the result is written to every row matching the same type and
    ''' item.
    ''' </summary>
    Private Sub DbSj4119(ByVal g_db As DbClass)
        Dim strsql As String = "select * from ins_cpt_userdefine_calcrule where typename='楼地面' and countitem='楼地面面积'"
        Dim ds As New DataSet
        g_db.QueryInterfacePara(strsql, ds)
        If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Exit Sub
        Dim formula As String = ds.Tables(0).Rows(0)("formula").ToString
        If formula.Contains("扣柱加门洞开口") Then
            formula = formula.Replace("扣柱加门洞开口", "扣柱；加门洞开口")
            strsql = "update ins_cpt_userdefine_calcrule set formula=? where typename='楼地面' and countitem='楼地面面积'"
            g_db.SqlParameters.Clear()
            g_db.SqlParameters.Add(formula)
            g_db.ExecSQLPara(strsql, True)
        End If
    End Sub

    ''' <summary>
    ''' Drops pub_qtq_coordinate when it exists, recreates it, and fills it with one row per
    ''' parameter of each shape in GjConfig\Wallparampc.xml.
    ''' </summary>
    Private Sub checkX(ByVal g_db As DbClass)
        Dim strsql As String = ""
        strsql = "select count(*) from Information_Schema.Tables where table_name='pub_qtq_coordinate'"
        Dim ds As New DataSet
        g_db.QueryInterfacePara(strsql, ds)
        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            If CInt(ds.Tables(0).Rows(0)(0).ToString) > 0 Then
                strsql = "drop table pub_qtq_coordinate"
                g_db.ExecSQLPara(strsql, True)
            End If
        End If
        strsql = "create table pub_qtq_coordinate(id int," & vbCrLf &
            vbTab & "shape_name nvarchar(20)," & vbCrLf &
            vbTab & "order_id int," & vbCrLf &
            vbTab & "keys nvarchar(10)," & vbCrLf &
            vbTab & "value nvarchar(10)," & vbCrLf &
            vbTab & "x float," & vbCrLf &
            vbTab & "y float)"
        g_db.ExecSQLPara(strsql, True)
        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.Load(System.Reflection.Assembly.GetExecutingAssembly().Location + "\..\GjConfig\Wallparampc.xml")
        ' Item(1) is the document's second top-level node, so the file must start with one node,
        ' such as an XML declaration, before its root element. Every child of a shape node is cast
        ' to XmlElement.
        For Each shapeNode As Xml.XmlNode In xmlDoc.ChildNodes.Item(1).ChildNodes
            Dim shapeName As String = CType(shapeNode, Xml.XmlElement).GetAttribute("Name")
            For Each paramNode As Xml.XmlNode In shapeNode.ChildNodes
                Dim paramElement As Xml.XmlElement = CType(paramNode, Xml.XmlElement)
                Dim orderId As String = paramElement.GetAttribute("id")
                Dim defaultValue As String = paramElement.GetAttribute("default")
                Dim x As String = paramElement.GetAttribute("x")
                Dim y As String = paramElement.GetAttribute("y")
                Dim key As String = paramElement.GetAttribute("key")
                ' AddWallValue writes through SqlDbOperating.g_db rather than the g_db passed to
                ' checkX.
                AddWallValue(shapeName, orderId, key, defaultValue, x, y)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns 0 when the query fails, 1 for no rows or a NULL max (empty table), and otherwise
    ''' max(id)+1. For example, a max of 9 gives 10.
    ''' </summary>
    Public Shared Function GetTableNextID(ByVal g_db As DbClass, ByVal tableName As String) As Integer
        Dim ds As DataSet = Nothing
        Dim strsql As String = "select max(id) from " + tableName
        g_db.SqlParameters.Clear()
        If Not g_db.QueryInterfacePara(strsql, ds, "获取下一个id出错") Then
            Return 0
        ElseIf ds.Tables(0).Rows.Count = 0 Then
            ds.Dispose()
            ds = Nothing
            Return 1
        ElseIf IsDBNull(ds.Tables(0).Rows(0)(0)) Then
            ds.Dispose()
            ds = Nothing
            Return 1
        Else
            Dim nextId As Integer = CInt(ds.Tables(0).Rows(0)(0)) + 1
            ds.Dispose()
            ds = Nothing
            Return nextId
        End If
    End Function

    ''' <summary>
    ''' Each row gets the next id read right before it is inserted. x and y must be integer text,
    ''' because Convert.ToInt32 throws on anything else, for example "12.5".
    ''' </summary>
    Private Sub AddWallValue(ByVal shape_name As String, ByVal order_id As String, ByVal key As String, ByVal value As String, ByVal x As String, ByVal y As String)
        Dim strsql As String = "insert into pub_qtq_coordinate (id,shape_name,order_id,keys,value,x,y) values(?,?,?,?,?,?,?)"
        Dim id As Integer = GetTableNextID(SqlDbOperating.g_db, "pub_qtq_coordinate")
        SqlDbOperating.g_db.SqlParameters.Clear()
        SqlDbOperating.g_db.SqlParameters.Add(id)
        SqlDbOperating.g_db.SqlParameters.Add(shape_name)
        SqlDbOperating.g_db.SqlParameters.Add(order_id)
        SqlDbOperating.g_db.SqlParameters.Add(key)
        SqlDbOperating.g_db.SqlParameters.Add(value)
        SqlDbOperating.g_db.SqlParameters.Add(Convert.ToInt32(x))
        SqlDbOperating.g_db.SqlParameters.Add(Convert.ToInt32(y))
        SqlDbOperating.g_db.ExecSQLPara(strsql, True)
    End Sub

    ''' <summary>
    ''' Widens the remark and TQD columns of the three result tables and the pidstr column, makes
    ''' them nullable, and adds lb to gj_compute_result. DbSj3065 later fills that lb column.
    ''' </summary>
    Public Sub UpdateTableColum(ByVal g_db As DbClass)
        Dim strsql As String = "alter table sys_deml alter column pidstr nvarchar(100) null;" & vbCrLf &
            "alter table ins_compute_result alter column remark nvarchar(100) null;" & vbCrLf &
            "alter table ins_compute_result alter column TQD nvarchar(50) null;" & vbCrLf &
            "alter table ins_compute_zdy_result alter column remark nvarchar(100) null;" & vbCrLf &
            "alter table ins_compute_zdy_result alter column TQD nvarchar(50) null;" & vbCrLf &
            "alter table ins_compute_result_naviswork alter column remark nvarchar(100) null;" & vbCrLf &
            "alter table ins_compute_result_naviswork alter column TQD nvarchar(50) null;" & vbCrLf &
            "alter table gj_compute_result add lb nvarchar(50) null"
        ' ExecSQLPara gets one statement at a time, so the batch is split on ";".
        Dim sqlList As List(Of String) = strsql.Split(";").ToList
        For i As Integer = 0 To sqlList.Count - 1
            g_db.ExecSQLPara(sqlList(i), True)
        Next
        g_db.ExecSQLPara(strsql, True)
    End Sub

    ''' <summary>
    ''' Drops each of the seven listed tables that exists and then recreates them.
    ''' ins_default_subtraction_condition is filled from the project's rule file, opened directly
    ''' with SqlCeConnection, and sys_default_calcrule_model is refreshed from mindb.
    ''' </summary>
    Public Sub AddTable(ByVal g_db As DbClass)
        Dim strsql As String = ""
        Dim ds As New DataSet
        Dim tableList As New List(Of String)
        tableList.Add("ins_default_subtraction_condition")
        tableList.Add("gj_gjzs_info")
        tableList.Add("gj_gjzs_cjinfo")
        tableList.Add("gj_gjzs_gjtinfo")
        tableList.Add("gj_gjzs_jminfo")
        tableList.Add("pub_gj_Input")
        tableList.Add("ins_compute_some_result")
        Dim ruleDir As String
        Dim ruleFile As String
        Dim conn As SqlCeConnection
        Dim adapter As SqlCeDataAdapter
        For i As Integer = 0 To tableList.Count - 1
            ' The table count comes from Information_Schema, so a drop is issued only for tables
            ' that exist.
            strsql = "select count(*) from Information_Schema.Tables where table_name='" & tableList(i) & "'"
            ds = New DataSet
            g_db.QueryInterfacePara(strsql, ds)
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                If CInt(ds.Tables(0).Rows(0)(0).ToString) > 0 Then
                    strsql = "drop table  " & tableList(i)
                    g_db.ExecSQLPara(strsql, True)
                End If
            End If
        Next
        strsql = "create table ins_default_subtraction_condition" & vbCrLf &
            "        (" & vbCrLf &
            vbTab & "        id int not null," & vbCrLf &
            vbTab & "        name nvarchar(50) null," & vbCrLf &
            vbTab & "        itemname nvarchar(50) null," & vbCrLf &
            vbTab & "        conditionDesc nvarchar(200) null," & vbCrLf &
            vbTab & "        value nvarchar(100) null," & vbCrLf &
            vbTab & "        valueDesc nvarchar(200) null," & vbCrLf &
            vbTab & "        belong nvarchar(200) null" & vbCrLf &
            "        )"
        g_db.ExecSQLPara(strsql, True)
        strsql = "select rulename from prj_project"
        ds = New DataSet
        g_db.SqlParameters.Clear()
        g_db.QueryInterfacePara(strsql, ds)
        ' Everything after this point, including creation of the gjzs, pub_gj_Input and result
        ' tables, runs only when the project has a rule name and its .cr file exists.
        If ds Is Nothing Then Exit Sub
        If ds.Tables.Count = 0 Then Exit Sub
        If ds.Tables(0).Rows.Count = 0 Then Exit Sub
        ruleDir = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location())
        ruleDir += "\CCalcRule\"
        ruleFile = ruleDir & ds.Tables(0).Rows(0)("rulename").ToString & ".cr"
        If Not System.IO.File.Exists(ruleFile) Then Exit Sub
        strsql = "select * from sys_default_subtraction_condition order by id"
        conn = New SqlCeConnection("Data Source=" & ruleFile & ";password=" & "<db-password>")
        adapter = New SqlCeDataAdapter(strsql, conn)
        ds = New DataSet
        Try
            adapter.Fill(ds)
            ' If the rule file has no subtraction rows, Return leaves AddTable here, so the tables
            ' below are not created in that case either.
            If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Return
            For Each dr As DataRow In ds.Tables(0).Rows
                strsql = "insert into ins_default_subtraction_condition(id,name,itemname,conditionDesc,value,valueDesc,belong) values(?,?,?,?,?,?,?)"
                g_db.SqlParameters.Clear()
                g_db.SqlParameters.Add(dr("id"))
                g_db.SqlParameters.Add(dr("name").ToString)
                g_db.SqlParameters.Add(dr("itemname").ToString)
                g_db.SqlParameters.Add(dr("conditionDesc").ToString)
                g_db.SqlParameters.Add(dr("value").ToString)
                g_db.SqlParameters.Add(dr("valueDesc").ToString)
                g_db.SqlParameters.Add(dr("belong").ToString)
                g_db.ExecSQLPara(strsql, True)
            Next
        Catch ex As Exception
        End Try
        conn.Close()
        strsql = "create table gj_gjzs_info(" & vbCrLf &
            "   id                   int                  not null," & vbCrLf &
            "   zsname               nvarchar(20)         null," & vbCrLf &
            "   classtype            nvarchar(10)         null" & vbCrLf &
            ")"
        g_db.ExecSQLPara(strsql, True)
        strsql = "  create table gj_gjzs_cjinfo(" & vbCrLf &
            "   pid                  int                  not null," & vbCrLf &
            "   id                   int                  null," & vbCrLf &
            "   linexh               nvarchar(10)         null," & vbCrLf &
            "   dfb                  float                null," & vbCrLf &
            "   info               nvarchar(15)         null," & vbCrLf &
            "   isjj                 int                  null" & vbCrLf &
            ")"
        g_db.ExecSQLPara(strsql, True)
        strsql = " create table gj_gjzs_gjtinfo(" & vbCrLf &
            "   pid                  int                  not null," & vbCrLf &
            "   cjxh                 nvarchar(100)        null," & vbCrLf &
            "   info                 nvarchar(15)         null" & vbCrLf &
            ")"
        g_db.ExecSQLPara(strsql, True)
        strsql = "create table gj_gjzs_jminfo(" & vbCrLf &
            "   pid                  int                  not null," & vbCrLf &
            "   isline               int                  null," & vbCrLf &
            "   x1                   float                null," & vbCrLf &
            "   y1                   float                null," & vbCrLf &
            "   x2                   float                null," & vbCrLf &
            "   y2                   float                null," & vbCrLf &
            "   x3                   float                null," & vbCrLf &
            "   y3                   float                null" & vbCrLf &
            ");"
        g_db.ExecSQLPara(strsql, True)
        strsql = "create table pub_gj_Input(" & vbCrLf &
            vbTab & "id int not null," & vbCrLf &
            vbTab & "value nvarchar(50)," & vbCrLf &
            vbTab & "VerifyKey nvarchar(50)," & vbCrLf &
            vbTab & "classname nvarchar(50)," & vbCrLf &
            vbTab & "inputName nvarchar(50)" & vbCrLf &
            ") "
        g_db.ExecSQLPara(strsql, True)
        strsql = "create table ins_compute_some_result(" & vbCrLf &
            "id int null," & vbCrLf &
            "pid int null," & vbCrLf &
            "floorfrom int null," & vbCrLf &
            "floorto int null," & vbCrLf &
            "papername nvarchar(20) null," & vbCrLf &
            "cptclass nvarchar(30) null," & vbCrLf &
            "fno int null," & vbCrLf &
            "fid int null," & vbCrLf &
            "name nvarchar(50) null," & vbCrLf &
            "position nvarchar(50) null," & vbCrLf &
            "formula nvarchar(500) null," & vbCrLf &
            "result nvarchar(20) null," & vbCrLf &
            "pfid int null," & vbCrLf &
            "orderid int null," & vbCrLf &
            "remark nvarchar(100) null," & vbCrLf &
            "TQD nvarchar(50) null" & vbCrLf &
            ")"
        g_db.ExecSQLPara(strsql, True)
        strsql = "create table ins_compute_some_zdy_result(" & vbCrLf &
            "id int null," & vbCrLf &
            "pid int null," & vbCrLf &
            "floorfrom int null," & vbCrLf &
            "floorto int null," & vbCrLf &
            "papername nvarchar(20) null," & vbCrLf &
            "cptclass nvarchar(30) null," & vbCrLf &
            "fno int null," & vbCrLf &
            "fid int null," & vbCrLf &
            "name nvarchar(50) null," & vbCrLf &
            "position nvarchar(50) null," & vbCrLf &
            "formula nvarchar(500) null," & vbCrLf &
            "result nvarchar(20) null," & vbCrLf &
            "pfid int null," & vbCrLf &
            "orderid int null," & vbCrLf &
            "remark nvarchar(100) null," & vbCrLf &
            "TQD nvarchar(50) null" & vbCrLf &
            ")"
        g_db.ExecSQLPara(strsql, True)
        ' sys_default_calcrule_model is replaced from mindb. The first two values keep their
        ' types, and the other five are passed as text.
        strsql = "delete from sys_default_calcrule_model"
        g_db.ExecSQLPara(strsql, True)
        strsql = "select * from sys_default_calcrule_model"
        mindb.QueryInterfacePara(strsql, ds)
        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
            For Each dr As DataRow In ds.Tables(0).Rows
                strsql = "insert into sys_default_calcrule_model values(?,?,?,?,?,?,?)"
                g_db.SqlParameters.Clear()
                g_db.SqlParameters.Add(dr(0))
                g_db.SqlParameters.Add(dr(1))
                g_db.SqlParameters.Add(dr(2).ToString)
                g_db.SqlParameters.Add(dr(3).ToString)
                g_db.SqlParameters.Add(dr(4).ToString)
                g_db.SqlParameters.Add(dr(5).ToString)
                g_db.SqlParameters.Add(dr(6).ToString)
                g_db.ExecSQLPara(strsql, True)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Applies a fixed batch of count-item and parameter changes. The delete of ids 832 to 848
    ''' first removes earlier copies of the inserts in that range.
    ''' </summary>
    Private Sub UpdateTable(ByVal g_db As DbClass)
        Dim strsql As String = ""
        strsql = "delete from pub_cpt_count where id>=832 and id<=848"
        g_db.ExecSQLPara(strsql, True)
        strsql = vbCrLf &
            "insert into pub_cpt_count values(48,832,'保温体积(到板底)',0);" & vbCrLf &
            "insert into pub_cpt_count values(48,833,'柱保温体积',0);" & vbCrLf &
            "insert into pub_cpt_count values(48,834,'梁保温体积(含底面)',0);" & vbCrLf &
            "insert into pub_cpt_count values(48,835,'保温体积(不含梁柱)',0);" & vbCrLf &
            "insert into pub_cpt_count values(48,836,'侧壁保温体积',0);" & vbCrLf &
            "insert into pub_cpt_count values(49,837,'保温体积(含梁底)',0);" & vbCrLf &
            "insert into pub_cpt_count values(49,838,'保温体积(到板底)',0);" & vbCrLf &
            "insert into pub_cpt_count values(49,839,'侧壁保温体积',0);" & vbCrLf &
            "insert into pub_cpt_count values(50,840,'梁保温体积(含底面)',0);" & vbCrLf &
            "insert into pub_cpt_count values(50,841,'梁保温体积(不含底面)',0);" & vbCrLf &
            "insert into pub_cpt_count values(51,842,'柱保温体积',0);" & vbCrLf &
            "insert into pub_cpt_count values(37,843,'综合脚手架',0);" & vbCrLf &
            "update pub_cpt_count set name='梁模板' where id=55;" & vbCrLf &
            "update pub_cpt_count set name='梁模板' where id=61;" & vbCrLf &
            "update pub_cpt_count set name='保温面积(到板底)' where id=605;" & vbCrLf &
            "update pub_cpt_count set name='柱保温面积' where id=416;" & vbCrLf &
            "update pub_cpt_count set name='梁保温面积(含底面)' where id=415;" & vbCrLf &
            "update pub_cpt_count set name='梁保温面积(不含底面)' where id=676;" & vbCrLf &
            "update pub_cpt_count set name='保温面积(不含梁柱)' where id=412;" & vbCrLf &
            "update pub_cpt_count set name='侧壁保温面积' where id=413;" & vbCrLf &
            "update pub_cpt_count set name='里脚手架' where id=30;" & vbCrLf &
            "update pub_cpt_count set name='单(双)排脚手架' where id=329;" & vbCrLf &
            "update pub_cpt_count set name='里脚手架' where id=26;" & vbCrLf &
            "update pub_cpt_count set name='单(双)排脚手架' where id=328;" & vbCrLf &
            "update pub_cpt_count set name='梁保温面积(含底面)' where id=332;" & vbCrLf &
            "update pub_cpt_count set name='梁保温面积(不含底面)' where id=675;" & vbCrLf &
            "update pub_cpt_count set name='柱保温面积' where id=333;" & vbCrLf &
            "update pub_cpt_count set name='里脚手架' where id=506;" & vbCrLf &
            "update pub_cpt_count set name='单(双)排脚手架' where id=507;" & vbCrLf &
            "update pub_cpt_count set name='保温面积(含梁底)' where id=227;" & vbCrLf &
            "update pub_cpt_count set name='保温面积(到板底)' where id=606;" & vbCrLf &
            "update pub_cpt_count set name='侧壁保温面积' where id=414;" & vbCrLf &
            "insert into pub_cpt_count values(12,844,'斜梁体积',0); " & vbCrLf &
            "insert into pub_cpt_count values(13,845,'斜梁体积',0); " & vbCrLf &
            "insert into pub_cpt_count values(41,846,'斜梁体积',0); " & vbCrLf &
            "insert into pub_cpt_count values(60,847,'斜梁体积',0);" & vbCrLf &
            "insert into pub_cpt_count values(60,847,'斜梁体积',0);" & vbCrLf &
            "insert into pub_cpt_count values(74,848,'斜梁体积',0);" & vbCrLf &
            "insert into pub_cpt_count values(12,849,'高大模板支撑',1);" & vbCrLf &
            "insert into pub_cpt_count values(13,850,'高大模板支撑',1);" & vbCrLf &
            "insert into pub_cpt_count values(41,851,'高大模板支撑',1);" & vbCrLf &
            "insert into pub_cpt_count values(74,852,'高大模板支撑',1);" & vbCrLf &
            "insert into pub_cpt_count values(17,853,'高大模板支撑',1);" & vbCrLf &
            "insert into pub_cpt_count values(5,854,'电梯井壁模板支撑增加费',1);  " & vbCrLf &
            "insert into pub_cpt_count values(6,855,'电梯井壁模板支撑增加费',1);" & vbCrLf &
            "insert into pub_cpt_count values(23,856,'弧形地面增加费',0);" & vbCrLf &
            "update pub_cpt_count set name='电梯井壁模板超高支撑增加费' where id=855;" & vbCrLf &
            "update pub_cpt_count set name='电梯井壁模板超高支撑增加费' where id=854;" & vbCrLf &
            "insert into pub_cpt_addparam values(760,73,'垫层外扩','100',0,1);" & vbCrLf &
            "insert into pub_cpt_addparam values(761,74,'垫层外扩','100',0,1);" & vbCrLf &
            "insert into pub_cpt_addparam values(761,75,'垫层厚度','100',0,1);" & vbCrLf &
            "delete from pub_cpt_addparam where pid=652;" & vbCrLf &
            "insert into pub_cpt_addparam values(652,59,'条数','1',0,1);" & vbCrLf &
            "insert into pub_cpt_addparam values(102,76,'卷起高度','100',0,1);" & vbCrLf &
            "delete from pub_cpt_addparam where pid=750;" & vbCrLf &
            "delete from pub_cpt_addparam where pid=653;" & vbCrLf &
            "delete from pub_cpt_addparam where pid=654;" & vbCrLf &
            "insert into pub_cpt_addparam values(832,77,'保温厚度','50',0,1);" & vbCrLf &
            "insert into pub_cpt_addparam values(833,78,'保温厚度','50',0,1);" & vbCrLf &
            "insert into pub_cpt_addparam values(834,79,'保温厚度','50',0,1);" & vbCrLf &
            "insert into pub_cpt_addparam values(835,80,'保温厚度','50',0,1);" & vbCrLf &
            "insert into pub_cpt_addparam values(836,81,'保温厚度','50',0,1);" & vbCrLf &
            "insert into pub_cpt_addparam values(837,82,'保温厚度','50',0,1);" & vbCrLf &
            "insert into pub_cpt_addparam values(838,83,'保温厚度','50',0,1);" & vbCrLf &
            "insert into pub_cpt_addparam values(839,84,'保温厚度','50',0,1);" & vbCrLf &
            "insert into pub_cpt_addparam values(840,85,'保温厚度','50',0,1);" & vbCrLf &
            "insert into pub_cpt_addparam values(841,86,'保温厚度','50',0,1);" & vbCrLf &
            "insert into pub_cpt_addparam values(842,87,'保温厚度','50',0,1);" & vbCrLf &
            "delete from pub_cpt_addparam where pid=652;" & vbCrLf &
            "update pub_cpt_count set name='天棚面积(扣梁墙位)' where id=707;" & vbCrLf &
            "insert into pub_cpt_count values(1,857,'柱超高部分体积',1);" & vbCrLf &
            "insert into pub_cpt_count values(2,858,'构造柱超高部分体积',1);" & vbCrLf &
            "insert into pub_cpt_count values(55,859,'墙柱超高部分体积',1);" & vbCrLf &
            "insert into pub_cpt_count values(73,860,'柱帽超高部分体积',1);" & vbCrLf &
            "insert into pub_cpt_count values(5,861,'砼墙超高部分体积',1);" & vbCrLf &
            "insert into pub_cpt_count values(6,862,'砼墙超高部分体积',1);" & vbCrLf &
            "delete from pub_cpt_addparam where id=7;" & vbCrLf &
            "update ins_cpt_item_rebar_property set value=0 where name='gjzs' or name='hxqzs'" & vbCrLf
        ' The batch is split on ";" and each piece runs separately. The first and last pieces
        ' carry only line breaks around their statement.
        Dim sqlList As List(Of String) = strsql.Split(";").ToList
        Dim nextId As Integer
        For i As Integer = 0 To sqlList.Count - 1
            g_db.ExecSQLPara(sqlList(i), True)
        Next
        ' Replaces the project's pub_cpt_item rows under class 7 that have revitid 0. A single
        ' JKKW row is then added, with the next id read from SqlDbOperating.g_db.
        strsql = "delete from pub_cpt_item where pid=7 and revitid=0"
        g_db.ExecSQLPara(strsql, True)
        nextId = GetTableNextID("pub_cpt_item")
        strsql = String.Format("insert into pub_cpt_item values(97,{0},'JKKW','',97,1,0)", nextId)
        g_db.ExecSQLPara(strsql, True)
    End Sub

    ''' <summary>
    ''' Same rule as the other overload (0 on failure, 1 when empty, otherwise max+1), but it always
    ''' queries SqlDbOperating.g_db.
    ''' </summary>
    Public Shared Function GetTableNextID(ByVal tableName As String) As Integer
        Dim ds As DataSet = Nothing
        Dim strsql As String = "select max(id) from " + tableName
        SqlDbOperating.g_db.SqlParameters.Clear()
        If Not SqlDbOperating.g_db.QueryInterfacePara(strsql, ds, "获取下一个id出错") Then
            Return 0
        ElseIf ds.Tables(0).Rows.Count = 0 Then
            ds.Dispose()
            ds = Nothing
            Return 1
        ElseIf IsDBNull(ds.Tables(0).Rows(0)(0)) Then
            ds.Dispose()
            ds = Nothing
            Return 1
        Else
            Dim nextId As Integer = CInt(ds.Tables(0).Rows(0)(0)) + 1
            ds.Dispose()
            ds = Nothing
            Return nextId
        End If
    End Function

    ''' <summary>
    ''' tables(3) declares four slots (0 to 3). Each default table is read from MainDB.cxt and
    ''' replaces the project's copy.
    ''' </summary>
    Public Sub LoadGjzsData(ByVal g_db As DbClass)
        Dim tables(3) As String
        tables(0) = "gj_gjzs_defaulgjtinfo"
        tables(1) = "gj_gjzs_Defaultcjinfo"
        tables(2) = "gj_gjzs_defaultinfo"
        tables(3) = "gj_gjzs_Defaultjminfo"
        For i As Integer = 0 To tables.Length - 1
            Dim ds As DataSet = Nothing
            Dim tableName As String = tables(i)
            LoadData(tableName, ds)
            InsertData(ds, tableName)
        Next
    End Sub

    ''' <summary>
    ''' Opens its own connection to data\Default\MainDB.cxt under the assembly folder ("\..\" steps
    ''' up from the file name) and disposes it right after the query. ds stays Nothing when the
    ''' query fails.
    ''' </summary>
    Private Sub LoadData(ByVal tablename As String, ByRef ds As DataSet)
        ds = Nothing
        Dim mainDb As New DbClass
        mainDb.DbLogin(System.Reflection.Assembly.GetExecutingAssembly().Location & "\..\data\Default\MainDB.cxt", "<db-password>")
        Dim strsql As String = ""
        strsql = "Select * from " & tablename
        mainDb.SqlParameters.Clear()
        mainDb.QueryInterfacePara(strsql, ds, "")
        mainDb.Dispose()
    End Sub

    ''' <summary>
    ''' A missing or empty source keeps the project table as it is. Otherwise the table is emptied
    ''' and every source row is inserted in column order.
    ''' </summary>
    Private Sub InsertData(ByVal ds As DataSet, ByVal tablename As String)
        If ds Is Nothing OrElse ds.Tables(0).Rows.Count = 0 Then Return
        Dim strsql As String = "delete from " & tablename
        SqlDbOperating.g_db.SqlParameters.Clear()
        SqlDbOperating.g_db.ExecSQLPara(strsql, True, "删除出错")
        Dim colCount As Integer = ds.Tables(0).Columns.Count
        Dim values As String = ""
        Dim dr As DataRow
        For i As Integer = 0 To colCount - 1
            values &= "?,"
        Next
        ' Drops the trailing comma, so three columns give "?,?,?".
        values = values.Substring(0, values.Length - 1)
        strsql = "insert into " & tablename & " values(" & values & ")"
        SqlDbOperating.g_db.SqlParameters.Clear()
        For Each dr In ds.Tables(0).Rows
            For k As Integer = 0 To colCount - 1
                SqlDbOperating.g_db.SqlParameters.Add(dr(k))
            Next
            ' Stops at the first insert that fails, and the remaining rows are not copied.
            If Not SqlDbOperating.g_db.ExecSQLPara(strsql, True) Then Return
        Next
    End Sub

    Public Sub InitUpdateTableData(ByVal g_db As DbClass)
        UpdataClassRule(g_db)
        UpdateTable2001(g_db)
        UpdateTableColum20001(g_db)
        AddTable2001(g_db)
        RebarGJAdd(g_db)
    End Sub

    ''' <summary>
    ''' Replaces pub_cpt_Rule with mindb's rows. Rows with an empty id, typeName or KeyWord are
    ''' skipped. If mindb cannot be read, the project table is left untouched, because the delete
    ''' comes after the check.
    ''' </summary>
    Public Sub UpdataClassRule(ByVal g_db As DbClass)
        Dim strsql As String = ""
        strsql = "select * from pub_cpt_Rule"
        Dim ds As DataSet = Nothing
        mindb.QueryInterfacePara(strsql, ds)
        If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return
        strsql = "delete from pub_cpt_Rule"
        g_db.ExecSQLPara(strsql, True)
        For Each dr As DataRow In ds.Tables(0).Rows
            If String.IsNullOrEmpty(dr("id").ToString) Then Continue For
            If String.IsNullOrEmpty(dr("typeName").ToString) Then Continue For
            If String.IsNullOrEmpty(dr("KeyWord").ToString) Then Continue For
            Dim id As String = CStr(dr("id"))
            Dim typeName As String = CStr(dr("typeName"))
            Dim keyWord As String = CStr(dr("KeyWord"))
            strsql = "insert into pub_cpt_Rule values(?,?,?)"
            g_db.SqlParameters.Clear()
            g_db.SqlParameters.Add(id)
            g_db.SqlParameters.Add(typeName)
            g_db.SqlParameters.Add(keyWord)
            g_db.ExecSQLPara(strsql, True)
        Next
    End Sub

    ''' <summary>
    ''' Adds the 桩基 and 自定义构件 types with their classes (109 to 116), count items, extra parameters
    ''' and default concrete grades, and sets condition 21 to 3.6. The pub_cpt_count rows for class
    ''' 116 are inserted before the class row itself, which is added last.
    ''' </summary>
    Private Sub UpdateTable2001(ByVal g_db As DbClass)
        Dim strsql As String = ""
        strsql = "update ins_default_subtraction_condition set value='3.6' where id=21;" & vbCrLf &
            "insert into pub_cpt_class values(10,108,'雨篷','YP','');" & vbCrLf &
            "insert into pub_cpt_type values(14,'桩基',0);" & vbCrLf &
            "insert into pub_cpt_class values(14,109,'预制桩','YZZ','');" & vbCrLf &
            "insert into pub_cpt_class values(14,110,'冲(钻)孔灌注桩','GZZ','');" & vbCrLf &
            "insert into pub_cpt_class values(14,111,'沉管灌注桩','CGGZZ','');" & vbCrLf &
            "insert into pub_cpt_class values(14,112,'人工挖孔灌注桩','RGWKGZZ','');" & vbCrLf &
            "insert into pub_cpt_type values(15,'自定义构件',0);" & vbCrLf &
            "insert into pub_cpt_class values(15,113,'点构件','DGJ','');" & vbCrLf &
            "insert into pub_cpt_class values(15,114,'线构件','XGJ','');" & vbCrLf &
            "insert into pub_cpt_class values(15,115,'面构件','MGJ','');" & vbCrLf &
            "insert into prj_papertype_classname values(2,14,'桩基');" & vbCrLf &
            "insert into prj_papertype_classname values(2,15,'自定义构件');" & vbCrLf &
            "insert into pub_cpt_addparam values(870,88,'超灌长度(mm)','500',0,1);" & vbCrLf &
            "insert into pub_cpt_addparam values(872,89,'超灌长度(mm)','500',0,1);" & vbCrLf &
            "insert into pub_cpt_addparam values(875,90,'护壁厚度(mm)','100',0,1);" & vbCrLf &
            "insert into pub_cpt_count values(108,863,'雨篷体积',0);" & vbCrLf &
            "insert into pub_cpt_count values(108,864,'雨篷模板面积',0);" & vbCrLf &
            "insert into pub_cpt_count values(108,865,'上表面积',0);" & vbCrLf &
            "insert into pub_cpt_count values(108,866,'下表面积',0);" & vbCrLf &
            "insert into pub_cpt_count values(108,867,'外侧线条面积',0);" & vbCrLf &
            "insert into pub_cpt_count values(109,868,'桩基长度',0);" & vbCrLf &
            "insert into pub_cpt_count values(109,869,'桩基体积',0);" & vbCrLf &
            "insert into pub_cpt_count values(110,870,'桩基长度',0);" & vbCrLf &
            "update pub_cpt_addparam set name='超灌长度' where id =88;" & vbCrLf &
            "update pub_cpt_addparam set name='下翻高度' where id =72;" & vbCrLf &
            "update pub_cpt_addparam set name='超灌长度' where id =89;" & vbCrLf &
            "update pub_cpt_addparam set name='护壁厚度' where id =90;" & vbCrLf &
            "insert into prj_cpt_TQD2 values('雨篷','C20','');" & vbCrLf &
            "insert into prj_cpt_TQD2 values('体构件','C25','');" & vbCrLf &
            "insert into prj_cpt_TQD2 values('预制桩','C60','');" & vbCrLf &
            "insert into prj_cpt_TQD2 values('冲(钻)孔灌注桩','C60','');" & vbCrLf &
            "insert into prj_cpt_TQD2 values('沉管灌注桩','C60','');" & vbCrLf &
            "insert into prj_cpt_TQD2 values('人工挖孔灌注桩','C60','');" & vbCrLf &
            "insert into pub_cpt_count values(110,871,'桩基体积',0);" & vbCrLf &
            "insert into pub_cpt_count values(111,872,'桩基长度',0);" & vbCrLf &
            "insert into pub_cpt_count values(111,873,'桩基体积',0);" & vbCrLf &
            "insert into pub_cpt_count values(112,874,'桩基长度',0);" & vbCrLf &
            "insert into pub_cpt_count values(112,875,'桩基体积',0);" & vbCrLf &
            "insert into pub_cpt_count values(113,876,'构件个数',0);" & vbCrLf &
            "insert into pub_cpt_count values(114,877,'构件长度',0);" & vbCrLf &
            "insert into pub_cpt_count values(115,878,'构件水平面积',0);" & vbCrLf &
            "insert into pub_cpt_count values(115,879,'构件立面面积',0);" & vbCrLf &
            "insert into pub_cpt_count values(116,880,'构件表面积',0);" & vbCrLf &
            "insert into pub_cpt_count values(116,881,'构件体积',0);" & vbCrLf &
            "insert into pub_cpt_class values(15,116,'体构件','TGJ','')"
        Dim sqlList As List(Of String) = strsql.Split(";").ToList
        For i As Integer = 0 To sqlList.Count - 1
            g_db.ExecSQLPara(sqlList(i), True)
        Next
    End Sub

    ''' <summary>
    ''' Widens the unit columns and rebar columns and adds the new gj_dg_item and gj_dg_graphy
    ''' columns. These must exist before RebarGJAdd and InsertZdyGJ write to them.
    ''' </summary>
    Public Sub UpdateTableColum20001(ByVal g_db As DbClass)
        Dim strsql As String = "alter table pub_dek alter column de_dw nvarchar(50) null;" & vbCrLf &
            "alter table pub_cpt_item_detail alter column qd_dw nvarchar(50) null;" & vbCrLf &
            "alter table sys_cpt_zdy_detail alter column qd_dw nvarchar(50) null;" & vbCrLf &
            "alter table sys_cpt_item_detail alter column qd_dw nvarchar(50) null;" & vbCrLf &
            "alter table gj_dg_graphy alter column jsj nvarchar(200) null;" & vbCrLf &
            "alter table gj_compute_result alter column zj float null;" & vbCrLf &
            "alter table gj_dg_graphy add bz nvarchar(20) null;" & vbCrLf &
            "alter table gj_dg_item add orderid int null;" & vbCrLf &
            "alter table gj_dg_item add gjlx nvarchar(100) null;" & vbCrLf &
            "alter table gj_dg_item add gjgl nvarchar(100) null;" & vbCrLf &
            "alter table gj_dg_item add jh nvarchar(50) null;" & vbCrLf &
            "alter table gj_dg_item add hz nvarchar(50) null;" & vbCrLf &
            "alter table gj_dg_item add shl nvarchar(30) null;" & vbCrLf &
            "alter table gj_dg_graphy add wg nvarchar(100) null"
        Dim sqlList As List(Of String) = strsql.Split(";").ToList
        For i As Integer = 0 To sqlList.Count - 1
            g_db.ExecSQLPara(sqlList(i), True)
        Next
    End Sub

    ''' <summary>
    ''' Creates six tables (stairs, pub_rebar_zdy and pub_rebar) from one text split on ";".
    ''' pub_rebar must exist for AddPub_rebar to seed it later.
    ''' </summary>
    Public Sub AddTable2001(ByVal g_db As DbClass)
        Dim strsql As String = ""
        strsql = "create table stairs_info_graphy_param(" & vbCrLf &
            "id int not null," & vbCrLf &
            "textboxid int not null," & vbCrLf &
            "x int not null," & vbCrLf &
            "y int not null," & vbCrLf &
            "value nvarchar(50)," & vbCrLf &
            "textboxname nvarchar(50)," & vbCrLf &
            "graphyid int not null," & vbCrLf &
            "hint nvarchar(30)" & vbCrLf &
            ");" & vbCrLf &
            "create table stairs_info_item(" & vbCrLf &
            "id int not null," & vbCrLf &
            "itemname nvarchar(50)," & vbCrLf &
            "graphytype nvarchar(50)," & vbCrLf &
            "graphyid int not null," & vbCrLf &
            "elementtype nvarchar(30)" & vbCrLf &
            ");" & vbCrLf &
            "create table pub_rebar_zdy(" & vbCrLf &
            vbTab & "id int null," & vbCrLf &
            vbTab & "pid int null," & vbCrLf &
            vbTab & "tname nvarchar(50) null" & vbCrLf &
            ");" & vbCrLf &
            "create table stairs_info_item_param(" & vbCrLf &
            "stairsname nvarchar(50)," & vbCrLf &
            "pid int not null," & vbCrLf &
            "floor_descript int not null," & vbCrLf &
            "ltlx nvarchar(50)," & vbCrLf &
            "tdxpbh nvarchar(30)," & vbCrLf &
            "tdspbh nvarchar(30)," & vbCrLf &
            "ptbbh nvarchar(30)," & vbCrLf &
            "ptklbh nvarchar(30)," & vbCrLf &
            "ptlbh nvarchar(30)," & vbCrLf &
            "tklbh nvarchar(30)" & vbCrLf &
            ");" & vbCrLf &
            "create table stairs_info_savechanged(" & vbCrLf &
            "num int not null," & vbCrLf &
            "id int not null," & vbCrLf &
            "itemname nvarchar(50)," & vbCrLf &
            "textboxname nvarchar(50)," & vbCrLf &
            "value nvarchar(50)," & vbCrLf &
            "graphytype nvarchar(50)" & vbCrLf &
            ");" & vbCrLf &
            "create table pub_rebar" & vbCrLf &
            "(" & vbCrLf &
            "id int null," & vbCrLf &
            "pid int null," & vbCrLf &
            "flname nvarchar(20) null," & vbCrLf &
            "revitfl nvarchar(20) null," & vbCrLf &
            "lx nvarchar(50) null," & vbCrLf &
            "lb nvarchar(50) null," & vbCrLf &
            "Sumzl float null" & vbCrLf &
            ")"
        Dim sqlList As List(Of String) = strsql.Split(";").ToList
        For i As Integer = 0 To sqlList.Count - 1
            g_db.ExecSQLPara(sqlList(i), True)
        Next
    End Sub


    Private Function IsNSJ(ByVal curno As String, ByVal lastno As String) As Boolean
        Dim curNoPre As String = curno.Substring(0, 2)
        Dim lastNoPre As String = lastno.Substring(0, 2)

        If curNoPre <> lastNoPre Then
            Return False
        Else
            Return True
        End If



    End Function

    Private Sub SJ0258to0301(ByRef db As DbClass)

        Dim strsql As String = ""
        strsql = "Select table_name from Information_Schema.Tables where table_name='sys_qdDeName'"
        strsql = "Create table sys_qdDeName( " +
        vbCrLf + "        id                   Int            null," +
        vbCrLf + "        qdname               nvarchar(50)    null," +
        vbCrLf + "        dename               nvarchar(50)    null" +
        vbCrLf + ")"
        SqlDbOperating.g_db.SqlParameters.Clear()
        SqlDbOperating.g_db.ExecSQLPara(strsql, True)

        strsql = "create table sys_cpt_item_detail (" +
vbCrLf + "pid                  Int                  null," +
vbCrLf + "classid              Int                  null," +
vbCrLf + "id                   Int                  null," +
vbCrLf + "parent_id            nvarchar(50)         null," +
vbCrLf + "qd_no                nvarchar(50)         null," +
vbCrLf + "qd_name              nvarchar(100)        null," +
vbCrLf + "qd_dw                nvarchar(10)         null," +
vbCrLf + "countitem            nvarchar(50)         null," +
vbCrLf + "Property             nvarchar(10)         null," +
vbCrLf + "addstr               nvarchar(100)        null," +
vbCrLf + "calcrule             nvarchar(100)        null," +
vbCrLf + "express              nvarchar(50)         null" +
vbCrLf + ")"
        SqlDbOperating.g_db.SqlParameters.Clear()
        SqlDbOperating.g_db.ExecSQLPara(strsql, True)
    End Sub

    Private Sub UpdateNo(ByVal db As DbClass, ByVal curNo As String)
        ' The update has no WHERE clause, so every row of prj_project gets the new number.
        Dim updateSql As String = "update prj_project Set no=? "
        db.SqlParameters.Clear()
        db.SqlParameters.Add(curNo)
        db.ExecSQLPara(updateSql, True)
    End Sub

    Private Function GetLastNo(ByVal g_db As DbClass) As String

        ' Logging mindb in here is what makes it usable for every later step. The number read is
        ' the first row's no, and "0" signals a failed query, which makes SJProject return False.
        mindb.DbLogin(IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location()) & "\data\default\MainDB.cxt", "<db-password>")
        Dim ds As DataSet = Nothing
        Dim strSql = "select no from  prj_project"
        mindb.SqlParameters.Clear()
        If Not mindb.QueryInterfacePara(strSql, ds, "查询数据库版本号出错") Then
            Return "0"
        Else
            Return ds.Tables(0).Rows(0)(0)
        End If
    End Function
    ''' <summary>
    ''' Reads the project's own number from its first prj_project row. It returns "0" when the query
    ''' fails, which ends SJProject's stage loop.
    ''' </summary>
    Private Function GetCurNo(ByVal db As DbClass) As String
        Dim ds As DataSet = Nothing
        Dim strSql = "select no from  prj_project"
        db.SqlParameters.Clear()
        If Not db.QueryInterfacePara(strSql, ds, "查询数据库版本号出错") Then
            Return "0"
        Else
            Return ds.Tables(0).Rows(0)(0)
        End If
    End Function


End Class
