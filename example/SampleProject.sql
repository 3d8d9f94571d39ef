-- 示例工程数据库: a project database at version 1.0 whose rows give every upgrade step something to do.
-- Make it with: sqlite3 sample.cxt < example/SampleProject.sql
create table prj_project(no nvarchar(20), rulename nvarchar(50));
insert into prj_project values('1.0','国标清单规则');

create table gj_compute_result(id int, th nvarchar(50), gh nvarchar(20), zj float, tx nvarchar(50), gs int, dgcd float, dgzl float, gjzl float, zgs int, hjzl float, jsj nvarchar(200), gszj nvarchar(200), jtgs int, jtzs nvarchar(20), dcjts int, dcjtcd float, zhujie nvarchar(100), djfs nvarchar(20), pid int, fid int, type nvarchar(20), name nvarchar(50), wqtzz nvarchar(50), wqtzjss nvarchar(200));
insert into gj_compute_result values(1,'5','HRB400',20,'',2,3.2,7.9,0,4,0,'L1+L2','L1+L2',0,'',0,0,'','',101,15,'柱','纵筋','','');
insert into gj_compute_result values(2,'5','HPB300',8,'',2,1.6,0.63,0,10,6.3,'L1+L2+L3','L1+L2+L3',0,'',0,0,'','',101,16,'柱','箍筋','','');
insert into gj_compute_result values(3,'1','HRB400',12,'',1,2,1.78,0,2,3.56,'L','L',0,'',0,0,'','',101,-1,'柱','手工钢筋','','');
insert into gj_compute_result values(4,'1','XG999',12,'',1,2,1.78,0,2,3.56,'L','L',0,'',0,0,'','',101,-2,'柱','手工钢筋','','');
create table gj_dg_item(id int, pid int, name nvarchar(50));
insert into gj_dg_item values(200015,101,'纵筋');
insert into gj_dg_item values(200016,101,'箍筋');
create table gj_dg_graphy(id int, name nvarchar(50), path nvarchar(100), jsj nvarchar(100), zs nvarchar(50));
insert into gj_dg_graphy values(1,'9','单根钢筋样式/','L','旧样式');
create table gj_dg_graphy_param(id int, pid int, x int, y int, value nvarchar(50), name nvarchar(50));
insert into gj_dg_graphy_param values(1,1,0,0,'100','L');

create table sys_default_calcrule_model(id int, pid int, model nvarchar(10), name nvarchar(50), formula nvarchar(300), description nvarchar(300), typename nvarchar(100));
insert into sys_default_calcrule_model values(9,9,'1','旧模式','旧','','');
create table gj_gjzs_defaultinfo(id int, zsname nvarchar(20), classtype nvarchar(10));
create table gj_gjzs_Defaultcjinfo(pid int, id int, linexh nvarchar(10), dfb float, info nvarchar(15), isjj int);
create table gj_gjzs_defaulgjtinfo(pid int, cjxh nvarchar(100), info nvarchar(15));
create table gj_gjzs_Defaultjminfo(pid int, isline int, x1 float, y1 float, x2 float, y2 float, x3 float, y3 float);
create table pub_cpt_Rule(id int, typeName nvarchar(50), KeyWord nvarchar(50));
insert into pub_cpt_Rule values(9,'旧构件','X');

create table pub_cpt_type(id int, name nvarchar(50), isshow int);
insert into pub_cpt_type values(1,'结构',0);
create table pub_cpt_class(pid int, id int, typename nvarchar(100), code nvarchar(20), remark nvarchar(50));
insert into pub_cpt_class values(1,1,'框架柱','KZ','');
insert into pub_cpt_class values(1,30,'基础梁','JCL','');
insert into pub_cpt_class values(1,40,'楼地面','LDM','');
create table pub_cpt_count(pid int, id int, name nvarchar(100), condition int);
insert into pub_cpt_count values(1,12,'柱体积',0);
insert into pub_cpt_count values(30,13,'梁体积',0);
insert into pub_cpt_count values(30,55,'模板',0);
insert into pub_cpt_count values(30,832,'旧项目',0);
create table pub_cpt_addparam(pid int, id int, name nvarchar(50), value nvarchar(50), isedit int, isshow int);
insert into pub_cpt_addparam values(13,7,'条数','2',0,1);
create table prj_papertype_classname(papertype int, typeid int, name nvarchar(50));
create table prj_cpt_TQD2(name nvarchar(50), tqd nvarchar(20), remark nvarchar(50));

create table pub_cpt_item(pid int, id int, name nvarchar(50), code nvarchar(20), classid int, orderid int, revitId int);
insert into pub_cpt_item values(1,11,'KZ1','KZ',1,1,1001);
insert into pub_cpt_item values(1,12,'KZ2','KZ',1,2,0);
insert into pub_cpt_item values(30,15,'JCL1','JCL',30,1,0);
insert into pub_cpt_item values(7,13,'旧JKKW','',7,1,0);
create table ins_cpt_item(id int, pub_id int, name nvarchar(50));
insert into ins_cpt_item values(101,11,'KZ1-1');
insert into ins_cpt_item values(102,12,'KZ2-1');
create table ins_cpt_item_rebar_property(pid int, name nvarchar(50), value nvarchar(50));
insert into ins_cpt_item_rebar_property values(101,'gjzs_true','1');
insert into ins_cpt_item_rebar_property values(101,'hxqzs_true','2');
insert into ins_cpt_item_rebar_property values(101,'gjzs','2');
insert into ins_cpt_item_rebar_property values(102,'gjzs_true','2');
create table ins_cpt_calcrule(pid int, model nvarchar(10));
insert into ins_cpt_calcrule values(12,'2');
insert into ins_cpt_calcrule values(13,'1');

create table sys_cpt_zdy_detail(id int, pid int, parent_id nvarchar(50), qd_no nvarchar(50), qd_name nvarchar(100), qd_dw nvarchar(10), countitem nvarchar(50), property nvarchar(10), addstr nvarchar(100), calcrule nvarchar(100), express nvarchar(50), yl1 nvarchar(50), yl2 nvarchar(50));
insert into sys_cpt_zdy_detail values(1,30,'','010101001','挖基础梁土方','m3','土方外运','','','','','','');
insert into sys_cpt_zdy_detail values(2,112,'','010302001','人工挖孔灌注桩','m3','桩基体积','','','','','','');
create table sys_cpt_item_detail(pid int, classid int, id int, parent_id nvarchar(50), qd_no nvarchar(50), qd_name nvarchar(100), qd_dw nvarchar(10), countitem nvarchar(50), Property nvarchar(10), addstr nvarchar(100), calcrule nvarchar(100), express nvarchar(50));
insert into sys_cpt_item_detail values(30,30,1,'','010103001','回填方','m3','定额回填土','','','','');
create table pub_cpt_item_detail(id int, pid int, qd_no nvarchar(50), qd_name nvarchar(100), qd_dw nvarchar(10), countitem nvarchar(50), addstr nvarchar(100));
insert into pub_cpt_item_detail values(1,15,'010103001','回填方','m3','清单回填土','');

create table pub_cpt_zdygjname(id int, name nvarchar(50), jsjzj int, jsj nvarchar(200), ishoop nvarchar(10), zs nvarchar(50), bz nvarchar(50), wg nvarchar(50));
insert into pub_cpt_zdygjname values(5,'5',0,'L1+L2','0','','主筋弯折','');
insert into pub_cpt_zdygjname values(7,'7',0,'L','0','','','');
insert into pub_cpt_zdygjname values(10001,'10001',0,'A+B','0','','自定义','');
create table pub_cpt_ZDYgjgraphy(pid int, id int, points nvarchar(200));
insert into pub_cpt_ZDYgjgraphy values(7,1,'0,0;100,0');
insert into pub_cpt_ZDYgjgraphy values(10001,1,'0,0;0,100');
create table pub_cpt_ZDYgjccline(pid int, id int, line nvarchar(50));
create table pub_cpt_ZDYgjblname(pid int, id int, name nvarchar(50));
