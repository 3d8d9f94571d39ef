''' <summary>
''' Tests for the count-item steps of ProjectSJClass, each run on a fresh project database that
''' NewProjectDb or SampleProjectDb has made SqlDbOperating.g_db. The first two build only the
''' tables a step reads and call the step directly. The last two run one version step through
''' ProjectDbSj on an upgrader from Upgrader, whose master database is already open. Results are
''' compared as strings built by Rows, with fields joined by "|" and rows by ";".
''' </summary>
Public Class CountItemTests
    <Fact>
    Public Sub AddPubRebarSeedsOnlyAnEmptyTable()
        Dim db = NewProjectDb("create table pub_rebar(id int, pid int, flname nvarchar(20), revitfl nvarchar(20), lx nvarchar(50), lb nvarchar(50), Sumzl float)")
        Dim sj As New ProjectSJClass
        ' pub_rebar starts empty, so the first call seeds the three-level tree of node, child node
        ' and component, each row's pid pointing at the row before it.
        sj.AddPub_rebar(db)
        Assert.Equal("1|0|节点1;2|1|子节点1;3|2|构件1", Rows(db, "select id,pid,flname from pub_rebar"))
        ' A second call on the now filled table adds nothing, and the count stays 3, so seeding
        ' happens only while the table is empty.
        sj.AddPub_rebar(db)
        Assert.Equal(3L, Scalar(db, "select count(*) from pub_rebar"))
    End Sub

    <Fact>
    Public Sub SjCountParmateKeepsSetValuesAndFillsMasterDefaults()
        Dim db = NewProjectDb(
            "create table pub_cpt_class(pid int, id int, typename nvarchar(100), code nvarchar(20), remark nvarchar(50))",
            "insert into pub_cpt_class values(1,30,'基础梁','JCL','')",
            "create table pub_cpt_count(pid int, id int, name nvarchar(100), condition int)",
            "insert into pub_cpt_count values(30,13,'土方外运',0)",
            "create table pub_cpt_addparam(pid int, id int, name nvarchar(50), value nvarchar(50), isedit int, isshow int)",
            "insert into pub_cpt_addparam values(13,102,'卷起高度','100',0,1)",
            "insert into pub_cpt_addparam values(13,103,'垫层厚度','100',0,1)",
            "create table sys_cpt_zdy_detail(id int, pid int, parent_id nvarchar(50), qd_no nvarchar(50), qd_name nvarchar(100), qd_dw nvarchar(10), countitem nvarchar(50), property nvarchar(10), addstr nvarchar(100), calcrule nvarchar(100), express nvarchar(50), yl1 nvarchar(50), yl2 nvarchar(50))",
            "insert into sys_cpt_zdy_detail values(1,30,'','','','','土方外运','','','','','','')",
            "insert into sys_cpt_zdy_detail values(2,30,'','','','','土方体积','','','','','','')",
            "create table sys_cpt_zdy_detail_add(pid int, id int, name nvarchar(50), value nvarchar(50))",
            "insert into sys_cpt_zdy_detail_add values(1,5,'卷起高度','150')")
        ' The strings are pub_cpt_addparam ids. Only detail row 1, whose countitem matches count
        ' 13's name 土方外运, gets an addstr, and row 2 stays empty, which is why the joined result
        ' ends in ";".
        Call New ProjectSJClass().SjCountParmate(New List(Of String) From {"102", "103"})
        ' 卷起高度 keeps the 150 already set in sys_cpt_zdy_detail_add, while 垫层厚度, which had no row
        ' there, takes the default 100.
        Assert.Equal("卷起高度(150),垫层厚度(100);", Rows(db, "select addstr from sys_cpt_zdy_detail order by id"))
        ' The add table is rebuilt for detail 1 with ids renumbered from 1, so the old row with id
        ' 5 is replaced, not kept.
        Assert.Equal("1|1|卷起高度|150;1|2|垫层厚度|100", Rows(db, "select * from sys_cpt_zdy_detail_add order by id"))
    End Sub

    <Fact>
    Public Sub SjCountNameRenamesTheItemOfThatTypeInAllThreeTables()
        Dim db = SampleProjectDb(
            "insert into pub_cpt_class values(14,112,'人工挖孔灌注桩','RGWKGZZ','')",
            "insert into pub_cpt_class values(14,109,'预制桩','YZZ','')",
            "insert into sys_cpt_zdy_detail values(3,109,'','','','','桩基体积','','','','','','')",
            "insert into sys_cpt_item_detail values(112,112,2,'','','','','桩基体积','','','','')",
            "insert into pub_cpt_item values(112,20,'ZJ1','ZJ',112,1,0)",
            "insert into pub_cpt_item_detail values(2,20,'','','','桩基体积','')")
        Upgrader().ProjectDbSj("4.1.1.6", db, New Document)
        Assert.Equal("2|桩身体积;3|桩基体积", Rows(db, "select id,countitem from sys_cpt_zdy_detail where id>1"))
        Assert.Equal("桩身体积", Scalar(db, "select countitem from sys_cpt_item_detail where id=2"))
        ' pub_cpt_item_detail row 2 is reached through item 20, whose pid is class 112, so the
        ' rename follows the extra item level as well.
        Assert.Equal("桩身体积", Scalar(db, "select countitem from pub_cpt_item_detail where id=2"))
    End Sub

    <Fact>
    Public Sub DbSj3067RenamesTheOldCountItemsOfFoundationTypes()
        Dim db = SampleProjectDb()
        Upgrader().ProjectDbSj("3.0.6.7", db, New Document)
        Assert.Equal("土方外运(含工作面);桩基体积", Rows(db, "select countitem from sys_cpt_zdy_detail order by id"))
        Assert.Equal("回填土(含工作面)", Scalar(db, "select countitem from sys_cpt_item_detail"))
        Assert.Equal("回填土(不含工作面)", Scalar(db, "select countitem from pub_cpt_item_detail"))
    End Sub
End Class
