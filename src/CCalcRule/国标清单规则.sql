-- 计算规则文件 国标清单规则.cr: the rules a project names in prj_project.rulename. Built with sqlite3.
create table sys_default_subtraction_condition(id int, name nvarchar(50), itemname nvarchar(50), conditionDesc nvarchar(200), value nvarchar(100), valueDesc nvarchar(200), belong nvarchar(200));
insert into sys_default_subtraction_condition values(21,'柱','超高','层高超过','3.3','m','柱');
insert into sys_default_subtraction_condition values(22,'梁','扣减','梁扣柱','是','','梁');

create table ins_cpt_userdefine_calcrule(id int, pid int, formula nvarchar(300), description ntext, typename nvarchar(100), countitem nvarchar(300), method nvarchar(300));
insert into ins_cpt_userdefine_calcrule values(1,12,'柱体积','','柱','旧柱体积','');
insert into ins_cpt_userdefine_calcrule values(2,13,'梁体积','','梁','梁体积','');
insert into ins_cpt_userdefine_calcrule values(3,20,'扣柱加门洞开口','','楼地面','楼地面面积','');

create table ins_cpt_calc_method(id int, typename nvarchar(100), rulename nvarchar(100), rulecontent nvarchar(300), mode nvarchar(50), desp nvarchar(300), remark nvarchar(100));
insert into ins_cpt_calc_method values(1,'梁','梁长','净长','1','按净长计算','');
