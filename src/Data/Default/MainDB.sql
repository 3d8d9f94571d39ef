-- 主数据库 MainDB.cxt: the master the upgrade copies from. Built into a SQLite file with sqlite3.
create table prj_project(no nvarchar(20), rulename nvarchar(50));
insert into prj_project values('4.1.2.3','');

create table sys_default_calcrule_model(id int, pid int, model nvarchar(10), name nvarchar(50), formula nvarchar(300), description nvarchar(300), typename nvarchar(100));
insert into sys_default_calcrule_model values(1,12,'1','扣梁','体积-梁','柱扣梁','柱');
insert into sys_default_calcrule_model values(2,12,'2','不扣梁','体积','柱不扣梁','柱');

create table sys_default_calcrule_model_upgrade(pid int, model nvarchar(10), formula nvarchar(300));
insert into sys_default_calcrule_model_upgrade values(12,'1','柱体积-梁头');
insert into sys_default_calcrule_model_upgrade values(12,'2','柱体积(不扣梁)');

create table sys_default_userdefine_calcrule(id int, pid int, formula nvarchar(300), description ntext, typename nvarchar(100), countitem nvarchar(300), method nvarchar(300));
insert into sys_default_userdefine_calcrule values(1,12,'柱体积(不扣梁)','','柱','柱体积','');
insert into sys_default_userdefine_calcrule values(2,20,'扣柱；加门洞开口','','楼地面','楼地面面积','');

create table sys_default_calc_method(id int, typename nvarchar(100), rulename nvarchar(100), rulecontent nvarchar(300), mode nvarchar(50), desp nvarchar(300), remark nvarchar(100));
insert into sys_default_calc_method values(1,'柱','柱高','层高-板厚','1','按层高计算','');

create table gj_gjzs_defaultinfo(id int, zsname nvarchar(20), classtype nvarchar(10));
insert into gj_gjzs_defaultinfo values(1,'4肢箍','柱');
insert into gj_gjzs_defaultinfo values(2,'6肢箍','柱');
create table gj_gjzs_Defaultcjinfo(pid int, id int, linexh nvarchar(10), dfb float, info nvarchar(15), isjj int);
insert into gj_gjzs_Defaultcjinfo values(1,1,'1-4',0.5,'b',0);
insert into gj_gjzs_Defaultcjinfo values(2,1,'1-6',0.5,'b',0);
insert into gj_gjzs_Defaultcjinfo values(2,2,'2-5',0.3,'h',1);
create table gj_gjzs_defaulgjtinfo(pid int, cjxh nvarchar(100), info nvarchar(15));
insert into gj_gjzs_defaulgjtinfo values(1,'1','b');
insert into gj_gjzs_defaulgjtinfo values(2,'1,2','h');
create table gj_gjzs_Defaultjminfo(pid int, isline int, x1 float, y1 float, x2 float, y2 float, x3 float, y3 float);
insert into gj_gjzs_Defaultjminfo values(1,1,0,0,400,0,0,0);
insert into gj_gjzs_Defaultjminfo values(2,1,0,0,600,0,0,0);

create table pub_cpt_Rule(id int, typeName nvarchar(50), KeyWord nvarchar(50));
insert into pub_cpt_Rule values(1,'框架柱','KZ');
insert into pub_cpt_Rule values(2,'框架梁','KL');

create table pub_cpt_zdygjname(id int, name nvarchar(50), jsjzj int, jsj nvarchar(200), ishoop nvarchar(10));
insert into pub_cpt_zdygjname values(5,'5',0,'L1+L2+L3','0');
insert into pub_cpt_zdygjname values(6,'6',0,'2*L','1');
create table pub_cpt_ZDYgjgraphy(pid int, id int, points nvarchar(200));
insert into pub_cpt_ZDYgjgraphy values(5,1,'0,0;0,500;500,500');
insert into pub_cpt_ZDYgjgraphy values(6,1,'0,0;500,0');
create table pub_cpt_ZDYgjccline(pid int, id int, line nvarchar(50));
insert into pub_cpt_ZDYgjccline values(5,1,'L1');
create table pub_cpt_ZDYgjblname(pid int, id int, name nvarchar(50));
insert into pub_cpt_ZDYgjblname values(5,1,'L1');
insert into pub_cpt_ZDYgjblname values(5,2,'L2');
