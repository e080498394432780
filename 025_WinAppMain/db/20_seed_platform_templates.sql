-- System templates of the platform administration classes (006, Pelbenor.PingTai.BillTransaction.dll)
-- that 03_seed.sql does not define: -105 auxiliary data, -108/-109 multi-level approvers,
-- -117 attachments, -118 display-column editor, -123 rights-list editor, 1111 merged column titles, 1114 log,
-- 1142/1143 event functions; fields the 006 classes name on -103 and 9 that 03_seed.sql lacks;
-- the menu items of these forms under the platform menu -32 (group -33); the tgroup categories
-- (FType -105) of the bssubmessage lists. Runs after 01..1x on a new database.
-- Enum-valued columns use 021 PelbeNorEnum: BsTransaction.FType = BillType (-1 TreeDg, -2 Dg,
-- -3 TreeBill, -6 Text), FHBillTypeID -140 grid editor / -141 card editor;
-- BsTemplate.ColType = ColumnType (1 text, 2 decimal, 3 combo, 5 check box, 6 date, 7 integer,
-- 13 picture). A lookup field is <Field> (SelItemCls = template id, or -105 with SelParentID =
-- bssubmessage list) plus rows <Field>_<Column> whose SelFieldName is the picked row's column.

delete from BsTemplate where FType in (-105,-108,-109,-117,-120,-118,-123,1111,1114,1142,1143,10020)
delete from BsTransaction where FID in (-101,-115,-119,-105,-108,-109,-117,-118,-123,1111,1114,1142,1143,10020)
GO

-- -105: auxiliary data (辅助资料): tree of tgroup FType -105 categories, grid of their
-- bssubmessage rows; BaseManage makes top categories visible/invisible (Use/UnUse).
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName)
  values(-105,'-105',-1,1,'辅助资料','辅助资料','bssubmessage',-105,'辅助资料',-140,'Pelbenor.PingTai.BillTransaction.dll','Pelbenor.PingTai.BillTransaction.BaseManage')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue,FDec) values(-105,0,1,'FNo','编号',1,1,1,0,1,'',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue,FDec) values(-105,0,2,'FName','名称',1,1,1,0,1,'',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue,FDec) values(-105,0,3,'FType','类别值',7,1,1,0,1,'0',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue,FDec) values(-105,0,4,'FParentID','分类',7,0,0,1,1,'0',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue,FDec) values(-105,0,5,'FDeleted','使用',7,0,0,1,1,'-150',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue,FDec) values(-105,0,6,'FBiller','制单人',1,0,0,1,1,'Biller',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue,FDec,FEditType) values(-105,0,7,'FID','内码',7,0,0,1,1,'0',0,1)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue,FDec,FEditType) values(-105,0,8,'FInDb','保存标志',7,0,0,1,0,'0',0,1)

-- -115: group data (组别资料), the lookup of the FParent/FHBranch fields -103 gives every form;
-- ManuEditTrans gives its rights under the menus of forms using it (PubMod.SetRightList reads this row).
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable) values(-115,'-115',-9,0,'组别资料','组别资料','tgroup')
-- -101: the lookup of a select-bill field's 源单类型 (frmSelfDefAdd: SelItemCls -101, SelFieldName
-- FDescription, joined on its FHSourTypeID): the forms themselves. -119: the tab form of a list's
-- linked bills (LianCha, BaseTab); its pages come from the caller.
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable) values(-101,'-101',-2,0,'源单类型','源单类型','BsTransaction')
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName) values(-119,'-119',-12,0,'联查','联查')

-- the categories of the lists 03_seed.sql fills (bssubmessage.FParentID = tgroup.FID), so the
-- auxiliary data form and the field editor ("-105 辅助资料", SelParentID) can pick them
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) select -1000101,'1000101','单据类型',-105,0,1 where not exists(select * from tgroup where FID=-1000101)
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) select -1000105,'1000105','比较关系',-105,0,1 where not exists(select * from tgroup where FID=-1000105)
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) select -1000117,'1000117','逻辑',-105,0,1 where not exists(select * from tgroup where FID=-1000117)
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) select -1000118,'1000118','左括号',-105,0,1 where not exists(select * from tgroup where FID=-1000118)
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) select -1000119,'1000119','右括号',-105,0,1 where not exists(select * from tgroup where FID=-1000119)
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) select 385,'385','审核状态',-105,0,1 where not exists(select * from tgroup where FID=385)
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) select 386,'386','关闭状态',-105,0,1 where not exists(select * from tgroup where FID=386)
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) select 387,'387','作废状态',-105,0,1 where not exists(select * from tgroup where FID=387)
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) select 505,'505','日期筛选',-105,0,1 where not exists(select * from tgroup where FID=505)
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) select 506,'506','审核筛选',-105,0,1 where not exists(select * from tgroup where FID=506)
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) select 507,'507','关闭筛选',-105,0,1 where not exists(select * from tgroup where FID=507)
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) select 508,'508','作废筛选',-105,0,1 where not exists(select * from tgroup where FID=508)
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) select 509,'509','勾选筛选',-105,0,1 where not exists(select * from tgroup where FID=509)
-- the "使用" list of the base-data forms the form definition creates (TextEditTrans: FHUse with
-- SelParentID -1000121 over the FDeleted column, default -150)
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) select -1000121,'1000121','使用状态',-105,0,1 where not exists(select * from tgroup where FID=-1000121)
insert into bssubmessage(FID,FNo,FName,FParentID) select -150,'1','使用',-1000121 where not exists(select * from bssubmessage where FID=-150)
insert into bssubmessage(FID,FNo,FName,FParentID) select -151,'2','停用',-1000121 where not exists(select * from bssubmessage where FID=-151)
GO

-- -108: multi-level approvers (BrowerTrans on BaseTreeBill): tree of the forms with FMutiCheck=1,
-- top grid the FHChecker1..4 fields of the selected form (FType, MapName, HeadText, FLevel from a
-- BsTemplate query), bottom grid their users (FUserNo, FUserName from BsMutiCheck).
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FEntryTable,FGroupType,FTreeText,FTransPos,FTransName)
  values(-108,'-108',-3,1,'多级审核','多级审核人','BsMutiCheck','BsMutiCheck',-108,'需多级审核的单据','Pelbenor.PingTai.BillTransaction.dll','Pelbenor.PingTai.BillTransaction.BrowerTrans')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) values(-108,0,1,'HeadText','审核字段',1,1,1,1,0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) values(-108,0,2,'FLevel','级别',7,1,1,1,1)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) values(-108,0,3,'MapName','字段名',1,0,0,1,0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) values(-108,0,4,'FType','单据ID',7,0,0,1,1)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) values(-108,1,1,'FUserNo','用户编号',1,1,1,1,0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) values(-108,1,2,'FUserName','用户名称',1,1,1,1,0)

-- -109: the approvers of one FHChecker field (BaseEditTrans on the grid editor BaseDG, opened
-- with the rows "select *,fname FNo_FName,1 FInDb from BsMutiCheck"); FMapName, FType and FLevel
-- get their defaults from the opener at load. FNo picks a user (template 9).
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FHBillTypeID,FTransPosEdit,FTransNameEdit)
  values(-109,'-109',-2,1,'审核人','审核人','BsMutiCheck',-140,'Pelbenor.PingTai.BillTransaction.dll','Pelbenor.PingTai.BillTransaction.BaseEditTrans')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName) values(-109,0,1,'FNo','用户编号',1,1,1,0,1,'9','FNo')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName) values(-109,0,2,'FNo_FName','用户名称',1,1,1,1,1,'','FName')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,DValue) values(-109,0,3,'FLevel','级别',7,1,1,1,1,'','','0')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName) values(-109,0,4,'FMapName','审核字段',1,0,0,1,1,'','')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,DValue) values(-109,0,5,'FType','单据ID',7,0,0,1,1,'','','0')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,DValue,FEditType) values(-109,0,6,'FID','内码',7,0,0,1,1,'','','0',1)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,DValue,FEditType) values(-109,0,7,'FInDb','保存标志',7,0,0,1,0,'','','0',1)
-- the grid editor numbers its new rows from bsmaxid (GalriFen.SetFIDRollUp)
insert into BsMaxID(FTable,FID) select 'BsMutiCheck',0 where not exists(select * from BsMaxID where FTable='BsMutiCheck')
GO

-- -118: display-column editor (TextEditTrans Save_118 replaces the BsTemplate row FType+MapName)
-- for the tab forms (-10/-11/-12); the opener passes FType.
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FHBillTypeID,FTransPosEdit,FTransNameEdit)
  values(-118,'-118',-6,1,'显示列','显示列管理','BsTemplate',-141,'Pelbenor.PingTai.BillTransaction.dll','Pelbenor.PingTai.BillTransaction.TextEditTrans')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(-118,0,1,'MapName','字段名',1,1,1,0,1,'')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(-118,0,2,'HeadText','显示名称',1,1,1,0,1,'')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(-118,0,3,'ColType','类型',7,1,1,0,1,'1')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(-118,0,4,'FPage','页',7,1,1,0,1,'0')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(-118,0,5,'SelItemCls','选择模板',1,1,1,0,1,'')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(-118,0,6,'SelFieldName','选择字段',1,1,1,0,1,'')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(-118,0,7,'Visible','查询可见',5,1,1,0,1,'1')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(-118,0,8,'FVisibleEdit','编辑可见',5,1,1,0,1,'1')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(-118,0,9,'FType','模板',7,0,0,1,1,'0')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue,FEditType) values(-118,0,10,'FID','内码',7,0,0,1,1,'0',1)

-- -123: the rights (bsrightlist) under one menu item (BaseEditTrans: SaveRightList rewrites the
-- rows of FParentID = the opener's TempID with FGroupID = its FHParentID).
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FHBillTypeID,FTransPosEdit,FTransNameEdit)
  values(-123,'-123',-2,1,'权限列表','权限管理','bsrightlist',-140,'Pelbenor.PingTai.BillTransaction.dll','Pelbenor.PingTai.BillTransaction.BaseEditTrans')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(-123,0,1,'FID','权限编号',1,1,1,0,1,'')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(-123,0,2,'FName','权限名称',1,1,1,0,1,'')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(-123,0,3,'FVisible','可见',5,1,1,0,1,'1')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(-123,0,4,'FGroupID','组',7,0,0,1,1,'0')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(-123,0,5,'FParentID','菜单',7,0,0,1,1,'0')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue,FEditType) values(-123,0,6,'FInDb','保存标志',7,0,0,1,0,'0',1)
GO

-- 1111: merged column titles of a list (PelbeNorDbTitle; BaseEditTrans: FHTempID from the
-- opener, FHGuanLian = comma list of the field names a title spans, no name twice).
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FHBillTypeID,FTransPosEdit,FTransNameEdit)
  values(1111,'1111',-2,1,'合并标题','合并标题','PelbeNorDbTitle',-140,'Pelbenor.PingTai.BillTransaction.dll','Pelbenor.PingTai.BillTransaction.BaseEditTrans')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(1111,0,1,'FHHeadText','合并标题',1,1,1,0,1,'')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(1111,0,2,'FHGuanLian','包含字段',1,1,1,0,1,'')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(1111,0,3,'FHMapName','字段名',1,0,0,0,1,'')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(1111,0,4,'FHTempID','模板',7,0,0,1,1,'0')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue,FEditType) values(1111,0,5,'FID','内码',7,0,0,1,1,'0',1)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue,FEditType) values(1111,0,6,'FInDb','保存标志',7,0,0,1,0,'0',1)
insert into BsMaxID(FTable,FID) select 'PelbeNorDbTitle',0 where not exists(select * from BsMaxID where FTable='PelbeNorDbTitle')

-- 1114: the log (BsLog) as a list; BaseQueryTrans adds "删除日志" (Filter1114).
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FTransPos,FTransName)
  values(1114,'1114',-2,1,'日志','系统日志','BsLog','Pelbenor.PingTai.BillTransaction.dll','Pelbenor.PingTai.BillTransaction.BaseQueryTrans')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) values(1114,0,1,'FCDate','时间',6,1,1,1,1)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) values(1114,0,2,'FUserName','用户',1,1,1,1,1)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) values(1114,0,3,'FRithtID','权限',1,1,1,1,1)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) values(1114,0,4,'FText','内容',1,1,1,1,1)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,FEditType) values(1114,0,5,'FID','内码',7,0,0,1,1,1)

-- -120: the columns of 008 DataGridViewList, the property grid of the tab editor (007 CSTabCtl list
-- pages): one row a field of the record, its title beside its value.
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) values(-120,0,1,'FHProperty','属性',1,1,1,1,0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) values(-120,0,2,'FHValue','值',1,1,1,0,0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) values(-120,0,3,'FHMapName','字段',1,0,0,1,0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) values(-120,0,4,'FHIndex','序号',7,0,0,1,0)
-- -117: the attachment manager (附件) that the editors open through ClsPub.ShowFrom with the
-- bill's FHTempID/FHBillID: a list of BsFuJianGuanLi (the file itself, FHFile, is not listed);
-- BaseQueryTrans lists that bill's rows, BaseEditTrans gives a new row its keys. FInDb marks the stored
-- rows (updated by FID); a new row takes its FID from BsMaxID (008 SetFIDRollUp).
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FTransPos,FTransName,FTransPosEdit,FTransNameEdit)
  values(-117,'-117',-2,1,'附件','附件管理','BsFuJianGuanLi','Pelbenor.PingTai.BillTransaction.dll','Pelbenor.PingTai.BillTransaction.BaseQueryTrans','Pelbenor.PingTai.BillTransaction.dll','Pelbenor.PingTai.BillTransaction.BaseEditTrans')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) values(-117,0,1,'FHName','文件名',1,1,1,1,1)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) values(-117,0,2,'FHDescription','说明',1,1,1,0,1)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) values(-117,0,3,'FHSize','大小',1,1,1,1,1)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(-117,0,4,'FHDate','日期',6,1,1,1,1,'getdate')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) values(-117,0,5,'FHTempID','单据模板',7,0,0,1,1)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) values(-117,0,6,'FHBillID','单据ID',7,0,0,1,1)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,FEditType) values(-117,0,7,'FID','内码',7,0,0,1,1,1)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) values(-117,0,8,'FInDb','保存标志',7,0,0,1,0)
insert into BsMaxID(FTable,FID) values('BsFuJianGuanLi',0)
GO

-- 1142: catalogue of event functions (PTBaseFunction; BaseManage: "导出" script of one row,
-- "例子" opens 1143 filtered by the function). 1143: the event-function rows of the forms
-- (PTBaseFunctionExec; BaseQueryTrans: filter by the opener's TempID / FHFuncNoID, "导出SQL";
-- TextEdit1143: FHTempID from the opener).
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName)
  values(1142,'1142',-1,1,'事件函数','事件函数','PTBaseFunction',1142,'全部函数',-140,'Pelbenor.PingTai.BillTransaction.dll','Pelbenor.PingTai.BillTransaction.BaseManage')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(1142,0,1,'FNo','编号',1,1,1,0,1,'')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(1142,0,2,'FName','名称',1,1,1,0,1,'')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(1142,0,3,'FHFuncName','函数名',1,1,1,0,1,'')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(1142,0,4,'FHRemark','说明',1,1,1,0,1,'')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(1142,0,5,'FParentID','分组',7,0,0,1,1,'0')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(1142,0,6,'FBiller','制单人',1,0,0,1,1,'Biller')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue,FEditType) values(1142,0,7,'FID','内码',7,0,0,1,1,'0',1)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue,FEditType) values(1142,0,8,'FInDb','保存标志',7,0,0,1,0,'0',1)

insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit)
  values(1143,'1143',-6,1,'事件函数设置','单据事件函数','PTBaseFunctionExec',-141,'Pelbenor.PingTai.BillTransaction.dll','Pelbenor.PingTai.BillTransaction.BaseQueryTrans','Pelbenor.PingTai.BillTransaction.dll','Pelbenor.PingTai.BillTransaction.TextEdit1143')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,DValue) values(1143,0,1,'FNo','编号',1,1,1,0,1,'','','')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,DValue) values(1143,0,2,'FHTempID','单据ID',7,1,1,0,1,'','','')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,DValue) values(1143,0,3,'FHFuncNo','函数',1,1,1,0,0,'1142','FNo','')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,DValue) values(1143,0,4,'FHFuncNo_FName','函数名称',1,1,1,1,0,'','FName','')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,DValue) values(1143,0,5,'FHFuncNo_FHFuncNoID','函数ID',7,0,0,1,1,'','FID','0')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,DValue) values(1143,0,6,'FHEventNoID','事件',7,1,1,0,1,'','','0')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,DValue) values(1143,0,7,'FHMapName','字段',1,1,1,0,1,'','','')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,DValue) values(1143,0,8,'FHCanShu','参数',1,1,1,0,1,'','','')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,DValue) values(1143,0,9,'FHCanShu2','参数2',1,1,1,0,1,'','','')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,DValue) values(1143,0,10,'FHCanShu3','参数3',1,1,1,0,1,'','','')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,DValue) values(1143,0,11,'FHIndex','顺序',7,1,1,0,1,'','','0')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,DValue) values(1143,0,12,'FBiller','制单人',1,0,0,1,1,'','','Biller')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,DValue) values(1143,0,13,'FParentID','分组',7,0,0,1,1,'','','0')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,DValue,FEditType) values(1143,0,14,'FID','内码',7,0,0,1,1,'','','0',1)
GO

-- -103 (form definition, TextEditTrans): the fields it names that 03_seed.sql lacks: the
-- "显示高级功能选项" switch (width 870/410, SelfDefAdd.ini), close on audit, the help text box and
-- the preview picture of the form kind (not columns of BsTransaction: NeedSave 0).
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue)
  select -103,0,20,'FAutoClosed','审核后关闭',5,1,1,0,1,'0' where not exists(select * from BsTemplate where FType=-103 and MapName='FAutoClosed')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue)
  select -103,0,21,'FHXSGJGNXX','显示高级功能选项',5,1,1,0,0,'0' where not exists(select * from BsTemplate where FType=-103 and MapName='FHXSGJGNXX')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue,FMutiLine)
  select -103,0,22,'FHBZSM','帮助说明',1,1,1,1,0,'',1 where not exists(select * from BsTemplate where FType=-103 and MapName='FHBZSM')
-- A picture field's name is written into a column of the form's table when the record is saved
-- (CSGroupBox.SavePicToDb), so BsTransaction gets the column FHYSTP (01_schema.sql lacks it).
alter table BsTransaction add FHYSTP varchar(200) not null default('')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue)
  select -103,0,23,'FHYSTP','预览',13,1,1,1,0,'' where not exists(select * from BsTemplate where FType=-103 and MapName='FHYSTP')

-- 9 (users, BaseEditTrans): the employee a user account stands for (FHEmpNo, its name
-- FHEmpNo_FHname and id FHEmpNo_FHEmpNoID = bsuser.FHEmpNoID); a saved account keeps FID =
-- its employee id, so the administrator's row carries its own id. The id row's SelFieldName
-- FID saves it into FHEmpNoID; with no employee list on the platform it is typed in the editor.
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,DValue)
  select 9,0,20,'FHEmpNo','职员编号',1,1,1,0,0,'','','' where not exists(select * from BsTemplate where FType=9 and MapName='FHEmpNo')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,DValue)
  select 9,0,21,'FHEmpNo_FHname','职员名称',1,1,1,0,0,'','','' where not exists(select * from BsTemplate where FType=9 and MapName='FHEmpNo_FHname')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,DValue)
  select 9,0,22,'FHEmpNo_FHEmpNoID','职员ID',7,0,1,0,1,'','FID','0' where not exists(select * from BsTemplate where FType=9 and MapName='FHEmpNo_FHEmpNoID')
update bsuser set FHEmpNoID=FID where FHEmpNoID=0
GO

-- menu items of these forms under the platform management group -33 of menu -32
-- (tgroup FType -100 = menu, sysmanu.FTypeID = the template opened), and their view rights
insert into tgroup(FID,FNo,FName,FType,FParentID) select -40,'970110','辅助资料',-100,-33 where not exists(select * from tgroup where FID=-40)
insert into tgroup(FID,FNo,FName,FType,FParentID) select -41,'970111','多级审核',-100,-33 where not exists(select * from tgroup where FID=-41)
insert into tgroup(FID,FNo,FName,FType,FParentID) select -42,'970112','消息',-100,-33 where not exists(select * from tgroup where FID=-42)
insert into tgroup(FID,FNo,FName,FType,FParentID) select -43,'970113','系统日志',-100,-33 where not exists(select * from tgroup where FID=-43)
insert into tgroup(FID,FNo,FName,FType,FParentID) select -44,'970114','事件函数',-100,-33 where not exists(select * from tgroup where FID=-44)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) select 40,'970110',-40,-105,10 where not exists(select * from sysmanu where FID=40)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) select 41,'970111',-41,-108,11 where not exists(select * from sysmanu where FID=41)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) select 42,'970112',-42,2,12 where not exists(select * from sysmanu where FID=42)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) select 43,'970113',-43,1114,13 where not exists(select * from sysmanu where FID=43)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) select 44,'970114',-44,1142,14 where not exists(select * from sysmanu where FID=44)
insert into bsrightlist(FID,FName,FGroupID,FParentID) select '-105_001','辅助资料查看',0,-40 where not exists(select * from bsrightlist where FID='-105_001')
insert into bsrightlist(FID,FName,FGroupID,FParentID) select '-105_003','辅助资料修改',0,-40 where not exists(select * from bsrightlist where FID='-105_003')
insert into bsrightlist(FID,FName,FGroupID,FParentID) select '-105_004','辅助资料删除',0,-40 where not exists(select * from bsrightlist where FID='-105_004')
insert into bsrightlist(FID,FName,FGroupID,FParentID) select '-108_001','多级审核查看',0,-41 where not exists(select * from bsrightlist where FID='-108_001')
insert into bsrightlist(FID,FName,FGroupID,FParentID) select '-108_003','多级审核修改',0,-41 where not exists(select * from bsrightlist where FID='-108_003')
insert into bsrightlist(FID,FName,FGroupID,FParentID) select '1114_001','日志查看',0,-43 where not exists(select * from bsrightlist where FID='1114_001')
insert into bsrightlist(FID,FName,FGroupID,FParentID) select '1114_004','日志删除',0,-43 where not exists(select * from bsrightlist where FID='1114_004')
insert into bsrightlist(FID,FName,FGroupID,FParentID) select '1142_001','事件函数查看',0,-44 where not exists(select * from bsrightlist where FID='1142_001')
insert into bsrightlist(FID,FName,FGroupID,FParentID) select '1142_003','事件函数修改',0,-44 where not exists(select * from bsrightlist where FID='1142_003')
insert into bsrightlist(FID,FName,FGroupID,FParentID) select '1143_001','单据事件函数查看',0,-44 where not exists(select * from bsrightlist where FID='1143_001')
insert into bsrightlist(FID,FName,FGroupID,FParentID) select '1143_002','单据事件函数新增',0,-44 where not exists(select * from bsrightlist where FID='1143_002')
insert into bsrightlist(FID,FName,FGroupID,FParentID) select '1143_003','单据事件函数修改',0,-44 where not exists(select * from bsrightlist where FID='1143_003')
insert into bsrightlist(FID,FName,FGroupID,FParentID) select '-123_001','权限列表',0,-13 where not exists(select * from bsrightlist where FID='-123_001')
-- 10020: the formula grid of the formula editor (006 Formula: BsFormu rows of one trigger field,
-- a row per number field of the form; FHHeadText comes from bstemplate, not saved).
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable)
  select 10020,'10020',-2,1,'计算公式','计算公式','BsFormu' where not exists(select * from BsTransaction where FID=10020)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID) values(10020,0,1,'FHHeadText','字段名',1,1,1,1,0,'','',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID) values(10020,0,2,'FHMapName','字段',1,1,1,1,1,'','',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID) values(10020,0,3,'FHText','公式',1,1,1,0,1,'','',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID) values(10020,0,4,'FHZXSX','执行顺序',7,1,1,0,1,'','',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID) values(10020,0,5,'FHXSZXGC','显示执行过程',5,1,1,0,1,'','',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID) values(10020,0,6,'FHFormu','公式(字段)',1,0,0,1,1,'','',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID) values(10020,0,7,'FHValueField','相关字段',1,0,0,1,1,'','',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID) values(10020,0,8,'FHName','触发字段',1,0,0,1,1,'','',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID) values(10020,0,9,'FHTempID','模板ID',7,0,0,1,1,'','',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID) values(10020,0,10,'FID','内码',7,0,0,1,0,'','',0)
-- -100 (menu item editor) is a tree card (FType -1): its save also sets FHNamePingYin =
-- dbo.f_GetPy(FHName) (CSGroupBox.SavePrivate), so sysmanu gets both (01_schema.sql lacks them).
alter table sysmanu add FHName varchar(100) not null default('')
alter table sysmanu add FHNamePingYin varchar(100) not null default('')
GO
-- System menu item OA系统: 006's menu class PelbeNorOASys (CreateManuObj loads it by DLL and class, FHKey set);
-- its ManuClick opens the OA site at the address in its code, http://oa.erp.example/SubModule/Login/Index.aspx.
insert into tgroup(FID,FNo,FName,FType,FParentID) values(914001,'9903','OA系统',-100,-10)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex,FHTransName,FHTransType,FHKey,FHName)
  values(914001,'9903',914001,0,914001,'Pelbenor.PingTai.BillTransaction.dll','Pelbenor.PingTai.BillTransaction.PelbeNorOASys','PelbeNorOASys','OA系统')
