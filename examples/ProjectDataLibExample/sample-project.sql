-- A small quantity-takeoff project database (the tables ProjectDataLib reads), with sample data.
create table pub_fb(id integer, name text, orderid integer);
create table pub_qdk(pid integer, is_cs integer, qd_no text, qd_na text, dw text, orderid integer);
create table pub_dek(fx_no text, de_no text, de_na text, de_dw text, orderid integer);
create table pub_cpt_item(id integer, name text);
create table pub_cpt_class(id integer, typename text);
create table pub_cpt_item_detail(id integer, pid integer, parent_id integer, qd_no text, qd_name text, qd_dw text, countitem text, property text);
create table pub_cpt_gj(id integer, name text);
create table pub_cpt_formula(id integer, pid integer, qd_no text, result text, formula text, property text, parent_id integer, parent_qd_no text);
create table Prj_TQD_CPTType(type text, class text, countitem text);
create table prj_cpt_TQD(type text, layerfrom integer, layerto integer, value text);
create table ins_compute_result(id integer, pid integer, floorfrom integer, floorto integer, papername text, cptclass text, fno text, fid integer, name text, position text, formula text, result real, pfid integer, orderid integer, remark text, TQD text);
create table ins_compute_result_naviswork(id integer, pid integer, floorfrom integer, floorto integer, papername text, cptclass text, fno text, fid integer, name text, position text, formula text, result real, pfid integer, orderid integer, remark text, TQD text);
create table ins_compute_zdy_result(id integer, pid integer, floorfrom integer, floorto integer, papername text, cptclass text, fno text, fid integer, name text, position text, formula text, result real, pfid integer, orderid integer, remark text, TQD text);
create table ins_compute_result2(fid integer, detailid integer, formula text, result text);
create table ins_compute_zdy_result2(fid integer, detailid integer, formula text, result text);
create table sys_cpt_zdy_detail(id integer, pid integer, parent_id integer, qd_no text, qd_name text, qd_dw text, countitem text, property text);
create table sys_qd_xmtz2(fx_no text, tz_na text, tz_nr text, islook integer, orderid integer);
create table gj_compute_result(id integer, th text, gh text, zj real, gs integer, dgcd real, dgzl real, gjzl real, zgs integer, hjzl real, jsj text, gszj text, jtgs integer, jtzs integer, dcjts integer, dcjtcd real, zhujie text, djfs text, pid integer, fid integer, type text, name text, lb text);
-- sample data
insert into pub_fb values(1,'混凝土及钢筋混凝土工程',1);
insert into pub_qdk values(1,0,'010502001','矩形柱','m3',1),(1,0,'010503002','矩形梁','m3',2),(1,1,'011702002','矩形柱模板','m2',3);
insert into pub_dek values('010502001','5-11','现浇混凝土 矩形柱','10m3',1),('011702002','17-50','矩形柱 复合模板','100m2',1);
insert into pub_cpt_item values(1,'柱'),(2,'梁');
insert into pub_cpt_class values(1,'楼地面'),(2,'内墙面');
insert into pub_cpt_item_detail values
 (10,1,0,'010502001','矩形柱','m3','体积','清单'),
 (11,1,10,'5-11','现浇混凝土 矩形柱','10m3','体积','定额'),
 (12,2,0,'010503002','矩形梁','m3','体积','清单'),
 (13,1,0,'011702002','矩形柱模板','m2','模板面积','清单'),
 (14,1,13,'17-50','矩形柱 复合模板','100m2','模板面积','定额'),
 (15,1,0,'011102001','楼地面','m2','面积','清单'),
 (16,1,0,'010801001','木质门','樘','数量','清单'),
 (50,1,0,'030411001','配管','m','长度','清单');
insert into Prj_TQD_CPTType values('砼强度','框架柱','体积');
insert into prj_cpt_TQD values('砼强度',1,3,'C30');
insert into ins_compute_result_naviswork values
 (1,10,1,1,'','框架柱','1',101,'KZ1','A/1','0.5*0.5*3',0.75,101,1,'','C30;;商品混凝土'),
 (2,10,2,2,'','框架柱','1',102,'KZ1','A/2','0.5*0.5*3',0.75,102,2,'挖土深度2m','C30;;商品混凝土'),
 (3,11,1,1,'','框架柱','1',101,'KZ1','A/1','0.5*0.5*3',0.75,101,1,'','C30;;商品混凝土'),
 (4,12,1,1,'','框架梁','2',201,'KL1','A/1-2','0.3*0.6*6',1.08,201,3,'','C35;;商品混凝土'),
 (5,13,1,1,'','框架柱','1',101,'KZ1','A/1','0.5*4*3',6,101,4,'',''),
 (6,14,1,1,'','框架柱','1',101,'KZ1','A/1','0.5*4*3',6,101,4,'',''),
 (7,16,1,1,'','门','3',301,'M1','B/1','1',1,301,5,'','');
insert into ins_compute_result select * from ins_compute_result_naviswork;
insert into ins_compute_result values(8,15,1,1,'','楼地面','4',401,'房间1','1-2/A-B','5*4',20,400,6,'','');
insert into ins_compute_result2 values(101,10,'0.1',0.1);
insert into sys_qd_xmtz2 values('010502001','混凝土种类','',0,1),('010502001','混凝土强度等级','C30',0,2),('010503002','混凝土强度等级','C35',0,1),('030411001','材质','PVC',0,1);
insert into sys_cpt_zdy_detail values(50,1,0,'Z001','柱实物量','m3','体积','清单');
insert into ins_compute_zdy_result values(1,50,1,1,'','框架柱','1',101,'KZ1','A/1','0.5*0.5*3',0.75,101,1,'','');
insert into gj_compute_result values(1,'1','1',20,4,3.2,7.9,31.6,8,63.2,'','',0,0,0,0,'','',10,101,'柱','KZ1','纵筋');
insert into ins_compute_result_naviswork values(8,12,2,2,'','框架梁','2',202,'KL2','B/1-2','0.3*0.6*6',1.08,202,6,'增加层数：2层','C35;;商品混凝土');
insert into pub_cpt_gj values(1,'手工项');
insert into pub_cpt_formula values(1,1,'010503002','2.5','2.5','清单',0,''),(2,1,'Z001','1.2','1.2','清单',0,'');
