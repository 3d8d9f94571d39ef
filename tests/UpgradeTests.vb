''' <summary>
''' Tests of the project upgrade, run on the sample project at version 1.0 (SampleProjectDb) against
''' the master database beside the library. One test runs SJProject end to end, and another shows
''' that a master that cannot be read leaves the project untouched. The others call a single step
''' through ProjectDbSj by its version string on an upgrader from Upgrader, some after the preparing
''' calls that step needs (UpdateTableColum, UpdateTableColum20001, LoadGjzsData). The Document
''' passed in decides which components count as family types, because only elements held as
''' FamilySymbol qualify.
''' </summary>
Public Class UpgradeTests
    ''' <summary>
    ''' The host's model: component type 1001 of the sample is a family type.
    ''' </summary>
    Private Shared Function HostDocument() As Document
        Dim doc As New Document
        ' 1001 is the revitId of a sample component. Storing it as a FamilySymbol makes that
        ' component a family type for the stirrup steps.
        doc.AddElement(New ElementId(1001), New FamilySymbol)
        Return doc
    End Function

    <Fact>
    Public Sub SJProjectBringsTheSampleProjectToTheMasterVersion()
        Dim db = SampleProjectDb()
        ' SJProject opens the master itself, so a plain new ProjectSJClass is used here rather
        ' than Upgrader.
        Assert.True(New ProjectSJClass().SJProject(db, HostDocument()))
        Assert.Equal("4.1.2.3", Scalar(db, "select no from prj_project"))
        ' 1.0: wall coordinates, the rule file's subtraction conditions (21 changed again at 1.1.0.7),
        ' the master's stirrup defaults and the count items.
        Assert.Equal(4L, Scalar(db, "select count(*) from pub_qtq_coordinate"))
        Assert.Equal("21|3.6;22|是", Rows(db, "select id,value from ins_default_subtraction_condition order by id"))
        Assert.Equal(3L, Scalar(db, "select count(*) from gj_gjzs_Defaultcjinfo"))
        Assert.Equal("梁模板", Scalar(db, "select name from pub_cpt_count where id=55"))
        Assert.Equal("0", Scalar(db, "select value from ins_cpt_item_rebar_property where name='gjzs'"))
        Assert.Equal("16|JKKW", Rows(db, "select id,name from pub_cpt_item where pid=97"))
        ' 1.1.0.7: the master's class rules, the pile classes and the single-rebar library.
        Assert.Equal("1|框架柱|KZ;2|框架梁|KL", Rows(db, "select * from pub_cpt_Rule"))
        Assert.Equal("人工挖孔灌注桩", Scalar(db, "select typename from pub_cpt_class where id=112"))
        Assert.Equal("1;6", Rows(db, "select name from gj_dg_graphy order by id"))
        ' Criteria 3.0.0.7 to 4.1.1.9.
        Assert.Equal(3L, Scalar(db, "select count(*) from pub_rebar"))
        ' Component 101 ends with one shown row (ishxg 0) and one hidden row (ishxg 1).
        Assert.Equal("101|0;101|1", Rows(db, "select pid,ishxg from gj_ins_gjzs_gjinfo order by ishxg"))
        Assert.Equal("柱体积(不扣梁)|柱体积;梁体积|梁体积;扣柱；加门洞开口|楼地面面积",
                     Rows(db, "select formula,countitem from ins_cpt_userdefine_calcrule order by id"))
        ' Row 3's category 三级钢 is the one the grade table gives for HRB400, and row 1's total 32
        ' comes from its refreshed formula.
        Assert.Equal("1||L1+L2+L3|32;3|三级钢|L|3.56", Rows(db, "select id,lb,gszj,hjzl from gj_compute_result where lb is not null or hjzl=32"))
        Assert.Equal("土方外运(含工作面);桩身体积", Rows(db, "select countitem from sys_cpt_zdy_detail order by id"))
        Assert.Equal("梁长", Scalar(db, "select rulename from ins_cpt_calc_method"))
    End Sub

    <Fact>
    Public Sub SJProjectAnswersFalseWhenTheMasterCannotBeRead()
        Dim db = SampleProjectDb()
        Dim hidden As String = MasterPath & ".hidden"
        ' Moving the file aside makes the master unreadable, and Finally moves it back even when
        ' the assertion fails, so the later tests still find it.
        IO.File.Move(MasterPath, hidden)
        Try
            Assert.False(New ProjectSJClass().SJProject(db, HostDocument()))
        Finally
            IO.File.Move(hidden, MasterPath)
        End Try
        ' Version 1.0 is unchanged, so a master that cannot be read stops the upgrade before any
        ' version is written.
        Assert.Equal("1.0", Scalar(db, "select no from prj_project"))
    End Sub

    <Fact>
    Public Sub CalcRulesAreRebuiltWithTheChosenModelsMasterFormula()
        Dim db = SampleProjectDb()
        Dim sj = Upgrader()
        sj.ProjectDbSj("3.0.5.1", db, HostDocument())
        ' pid 12 chose model 2, which the master has; pid 13 chose model 1, which it lacks; pid 20 chose none.
        Assert.Equal("12|柱体积(不扣梁)|旧柱体积;13|梁体积|梁体积;20|扣柱加门洞开口|楼地面面积",
                     Rows(db, "select pid,formula,countitem from ins_cpt_userdefine_calcrule order by id"))
        Assert.Equal("1;2", Rows(db, "select id from sys_default_userdefine_calcrule"))
        sj.ProjectDbSj("3.0.7.8", db, HostDocument())
        Assert.Equal("柱体积", Scalar(db, "select countitem from ins_cpt_userdefine_calcrule where pid=12"))
        sj.ProjectDbSj("4.1.1.9", db, HostDocument())
        Assert.Equal("扣柱；加门洞开口", Scalar(db, "select formula from ins_cpt_userdefine_calcrule where pid=20"))

        ' The 3.0.7.3 group copies the calculation methods once per upgrade.
        db.ExecSQLPara("create table sys_default_calc_method(id int,typename nvarchar(100),rulename nvarchar(100),rulecontent nvarchar(300),mode nvarchar(50),desp nvarchar(300),remark nvarchar(100))", True)
        db.ExecSQLPara("create table ins_cpt_calc_method(id int,typename nvarchar(100),rulename nvarchar(100),rulecontent nvarchar(300),mode nvarchar(50),desp nvarchar(300),remark nvarchar(100))", True)
        sj.ProjectDbSj("3.0.7.3", db, HostDocument())
        Assert.Equal("柱高", Scalar(db, "select rulename from sys_default_calc_method"))
        Assert.Equal("梁长", Scalar(db, "select rulename from ins_cpt_calc_method"))
        ' The copied rows are deleted, then the next version of the same group runs on the same
        ' upgrader. The count of 0 shows the copy is not repeated.
        db.ExecSQLPara("delete from ins_cpt_calc_method", True)
        sj.ProjectDbSj("3.0.7.4", db, HostDocument())
        Assert.Equal(0L, Scalar(db, "select count(*) from ins_cpt_calc_method"))
    End Sub

    <Fact>
    Public Sub StirrupLegsAreRebuiltOnlyForFamilyTypes()
        ' Component 12 is pointed at revitId 1002, which the document holds as a plain Element, so
        ' it is not a family type and gets no stirrup rows.
        Dim db = SampleProjectDb("update pub_cpt_item set revitId=1002 where id=12")
        Dim doc = HostDocument()
        doc.AddElement(New ElementId(1002), New Element)
        Dim sj = Upgrader()
        ' LoadGjzsData is called on the same upgrader before the step, which works from the layout
        ' data loaded here.
        sj.LoadGjzsData(db)
        sj.ProjectDbSj("3.0.4.1", db, doc)
        ' Component 101: gjzs_true 1 and gjzs 2 shown, hxqzs_true 2 hidden. Component 102 is no family type.
        Assert.Equal("101|1|0;101|1,2|0;101|1,2|1", Rows(db, "select pid,cjxh,ishxg from gj_ins_gjzs_gjinfo order by ishxg,cjxh"))
        ' 101 gets five layer rows and 102 none, so the layer copy is also limited to family
        ' types.
        Assert.Equal(5L, Scalar(db, "select count(*) from gj_ins_gjzs_cjinfo where pid=101"))
        Assert.Equal(0L, Scalar(db, "select count(*) from gj_ins_gjzs_cjinfo where pid=102"))
    End Sub

    <Fact>
    Public Sub CustomShapesAreReloadedAndRebarsOfChangedFormulasRefreshed()
        Dim db = SampleProjectDb()
        Dim sj = Upgrader()
        sj.UpdateTableColum(db)
        sj.UpdateTableColum20001(db)
        sj.ProjectDbSj("3.0.7.2", db, HostDocument())
        ' 7 is gone with the master's reload, 10001 is kept, 5 keeps its note and 6 takes the XML formula.
        Assert.Equal("5|L1+L2+L3|主筋弯折|;6|2*L+10d||1;10001|A+B|自定义|",
                     Rows(db, "select id,jsj,bz,wg from pub_cpt_zdygjname order by id"))
        Assert.Equal("5;6;10001", Rows(db, "select pid from pub_cpt_ZDYgjgraphy order by pid"))
        ' Both rebars of shape 5 take the formula L1+L2+L3 and a total weight recomputed as single
        ' weight times count, rounded.
        Assert.Equal("1|L1+L2+L3|32;2|L1+L2+L3|6.3", Rows(db, "select id,gszj,hjzl from gj_compute_result where th='5'"))
    End Sub

    <Fact>
    Public Sub SingleRebarShapesAreReloadedFromTheXml()
        Dim db = SampleProjectDb()
        Dim sj = Upgrader()
        sj.UpdateTableColum20001(db)
        sj.ProjectDbSj("3.0.8.2", db, HostDocument())
        ' Shape 6 gets its formula, hook flag and hook angle 180 from the XML, while shape 1 has
        ' no hook and an empty angle.
        Assert.Equal("1|1|L|直筋|0|;2|6|2*L+10d|两端弯钩|1|180", Rows(db, "select id,name,jsj,zs,wg,wqz from gj_dg_graphy order by id"))
        Assert.Equal("1|1|L|3000;2|2|L|3000;3|2|d|10", Rows(db, "select id,pid,name,value from gj_dg_graphy_param order by id"))
    End Sub

    <Fact>
    Public Sub DefaultStirrupTablesAreCopiedFromTheMaster()
        ' Project row 1 (旧) is expected to be replaced by the master's 4肢箍, while row 9 (自定义),
        ' which the master lacks, must survive.
        Dim db = SampleProjectDb("insert into gj_gjzs_defaultinfo values(1,'旧','柱')", "insert into gj_gjzs_defaultinfo values(9,'自定义','梁')")
        Dim sj = Upgrader()
        sj.ProjectDbSj("3.0.5.6", db, HostDocument())
        sj.ProjectDbSj("3.0.6.1", db, HostDocument())
        Assert.Equal("1|4肢箍;2|6肢箍;9|自定义", Rows(db, "select id,zsname from gj_gjzs_defaultinfo order by id"))
        Assert.Equal(3L, Scalar(db, "select count(*) from gj_gjzs_Defaultcjinfo"))
        Assert.Equal(2L, Scalar(db, "select count(*) from gj_gjzs_defaulgjtinfo"))
        Assert.Equal(2L, Scalar(db, "select count(*) from gj_gjzs_Defaultjminfo"))
    End Sub

    <Fact>
    Public Sub CategoryIsFilledOnlyForHandAddedRebarsOfKnownGrade()
        Dim db = SampleProjectDb()
        Dim sj = Upgrader()
        sj.UpdateTableColum(db)
        sj.ProjectDbSj("3.0.6.6", db, HostDocument())
        Assert.Equal("1|;2|;3|三级钢;4|", Rows(db, "select id,lb from gj_compute_result order by id"))
    End Sub
End Class
