-- 004 PelbeNor.ValmeVex (freight notes), 005 PelbeNor.GZTrans (payroll), 034 PelbeNor.XianJinZhang
-- (cash journal): their tables, templates, lookups, settings, menus and a few sample records.
-- Enum-valued columns use 021 PelbeNorEnum: BsTransaction.FType -1 tree base data (FHBillTypeID -141
-- card editor), -2 list with grid editor, -6 list with card editor; BsTemplate.ColType 1 text,
-- 2 decimal, 3 drop-down, 6 date, 7 integer. A lookup is <Field> (SelItemCls = template, or -105 =
-- bssubmessage list SelParentID) plus <Field>_<X> rows whose SelFieldName is the picked column;
-- the one with SelFieldName FID stores a.<X>. Ids the code does not name: 918000-918999.

-- the tables only these three parts use
create table bstuoyundan (FID int not null primary key, FNo varchar(50) not null default(''), FBiller varchar(50) not null default(''),
  FHDate datetime not null default(getdate()), FHTYDH varchar(50) not null default(''), FHTuoYunRen varchar(100) not null default(''),
  FHFHZDNoID int not null default(0), FHFKFS varchar(50) not null default(''), FHHeJi decimal(18,2) not null default(0),
  FHYiShouKuan decimal(18,2) not null default(0), FHZhuangTai varchar(50) not null default(''),
  FHJJFSID int not null default(0), FHJFSL decimal(18,2) not null default(0), FHSTSL decimal(18,2) not null default(0),
  FHPrice decimal(18,4) not null default(0), FHYF decimal(18,2) not null default(0), FHBF decimal(18,2) not null default(0),
  FHSSFY decimal(18,2) not null default(0))
create table BsShouHuoZhanDian (FID int not null primary key, FNo varchar(50) not null default(''), FHName varchar(100) not null default(''),
  FHSHZD varchar(100) not null default(''), FParentID int not null default(0), FBiller varchar(50) not null default(''))
create table BsShouKuanDan (FID int not null primary key, FNo varchar(50) not null default(''), FBiller varchar(50) not null default(''),
  FParentID int not null default(0), FHDate datetime not null default(getdate()), FHZhanDianNoID int not null default(0),
  FHShouZhiTypeID int not null default(0), FHShouRu decimal(18,2) not null default(0), FHZhiChu decimal(18,2) not null default(0),
  FHYuE decimal(18,2) not null default(0), FHYuE1 decimal(18,2) not null default(0), FHTuoYunDanHao varchar(50) not null default(''),
  FHCustName varchar(100) not null default(''), FHSup varchar(100) not null default(''), FHRuKuNo varchar(50) not null default(''),
  FHRemark varchar(500) not null default(''), FHSourTypeID int not null default(0), FHSourID int not null default(0),
  FHSourNo varchar(50) not null default(''), FHBranchID int not null default(0), FHHuiLv decimal(18,6) not null default(1),
  FHZHChuID int not null default(0), FHYuEChu decimal(18,2) not null default(0), FHYuE1Chu decimal(18,2) not null default(0))
create table BsAccNo (FID int not null primary key, FNo varchar(50) not null default(''), FHName varchar(100) not null default(''),
  FHBiBieID int not null default(0), FHBranchID int not null default(0), FParentID int not null default(0), FBiller varchar(50) not null default(''))
create table PelbeNorBiBie (FID int not null primary key, FNo varchar(50) not null default(''), FName varchar(100) not null default(''),
  FHRate decimal(18,6) not null default(1), FParentID int not null default(0), FBiller varchar(50) not null default(''))
-- receivables (FHYSK due, FHYSKuan received, FHWSK open) and customer prepayments (FHYFK paid in,
-- FHYYK used, FHWYK left); payables (FHYZK due, FHYYK paid, FHWYK open) and supplier advances
-- (FHYZK paid out, FHYYK used, FHWYK left)
create table SSYingShouKuan (FID int not null primary key, FNo varchar(50) not null default(''), FBiller varchar(50) not null default(''),
  FHDate datetime not null default(getdate()), FHKHBHID int not null default(0), FHYSK decimal(18,2) not null default(0),
  FHYSKuan decimal(18,2) not null default(0), FHWSK decimal(18,2) not null default(0), FHSourID int not null default(0),
  FHSourNo varchar(50) not null default(''))
create table SSYuFuKuan (FID int not null primary key, FNo varchar(50) not null default(''), FHFKRQ datetime not null default(getdate()),
  FHKHBHID int not null default(0), FHYFK decimal(18,2) not null default(0), FHYYK decimal(18,2) not null default(0),
  FHWYK decimal(18,2) not null default(0))
create table SSYingFuKuan (FID int not null primary key, FNo varchar(50) not null default(''), FBiller varchar(50) not null default(''),
  FHDate datetime not null default(getdate()), FHGYSBHID int not null default(0), FHYZK decimal(18,2) not null default(0),
  FHYYK decimal(18,2) not null default(0), FHWYK decimal(18,2) not null default(0), FHSourID int not null default(0),
  FHSourNo varchar(50) not null default(''))
create table SSYuZhiKuan (FID int not null primary key, FNo varchar(50) not null default(''), FHZFRQ datetime not null default(getdate()),
  FHGYSBHID int not null default(0), FHYZK decimal(18,2) not null default(0), FHYYK decimal(18,2) not null default(0),
  FHWYK decimal(18,2) not null default(0))
-- payroll: attendance and its adjustments, the salary rows, the views the payroll joins
-- (BsJiSuanZiLiao: view<FHFNo> under alias FHQianZhui; FHSum 1 sums per month; FHNeedUpDate 1 is
-- rebuilt when the formula list opens), formula names, the factory calendar
create table bskaoqin (FID int not null primary key, FNo varchar(50) not null default(''), FBiller varchar(50) not null default(''),
  FHEmpNoID int not null default(0), FHDate datetime not null default(getdate()), FHChuQin decimal(18,2) not null default(0),
  FHJiaBan decimal(18,2) not null default(0))
create table bskaoqinDiao (FID int not null primary key, FNo varchar(50) not null default(''), FBiller varchar(50) not null default(''),
  FHEmpNoID int not null default(0), FHDate datetime not null default(getdate()), FHChuQin decimal(18,2) not null default(0),
  FHJiaBan decimal(18,2) not null default(0))
create table BsGongZi (FID int not null primary key, FHYear int not null default(0), FHMonth int not null default(0),
  FHEmpNoID int not null default(0), FHJiBen decimal(18,2) not null default(0), FHJiaBan decimal(18,2) not null default(0),
  FHShiFa decimal(18,2) not null default(0))
create table BsJiSuanZiLiao (FID int not null primary key, FHFNo varchar(50) not null default(''), FHQianZhui varchar(20) not null default(''),
  FHSum int not null default(0), FHNeedUpDate int not null default(1))
create table BsFormuText (FNo varchar(50) not null default(''), FName varchar(100) not null default(''))
create table BsRiLi (FHYear int not null default(0), FHMonth int not null default(0), FHDays int not null default(0),
  FHJiXin int not null default(0), FHXinJia int not null default(0))
GO

-- 004 freight. 10037 freight note: 收款 opens the cash entry 1067, a note with money received or a
-- status opens locked; 10007 receipt: station and balance defaults; 10179 freight calculation.
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit)
  values(10037,'10037',-6,1,'托运单','托运单','bstuoyundan',0,'',0,'','','PelbeNor.ValmeVex.dll','PelbeNor.ValmeVex.BaseEditTrans')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue)
  select 10037,0,1,'FNo','单号',1,1,1,0,1,'','',0,0,'' union all
  select 10037,0,2,'FHDate','日期',6,1,1,0,1,'','',0,0,'' union all
  select 10037,0,3,'FHTYDH','托运单号',1,1,1,0,1,'','',0,0,'' union all
  select 10037,0,4,'FHTuoYunRen','托运人',1,1,1,0,1,'','',0,0,'' union all
  select 10037,0,5,'FHFHZDNo','发货站点',1,1,1,0,0,'918201','FNo',0,0,'' union all
  select 10037,0,6,'FHFHZDNo_FHFHZD','站点名称',1,1,1,1,0,'','FHName',0,0,'' union all
  select 10037,0,7,'FHFHZDNo_FHFHZDNoID','站点ID',7,0,0,1,1,'','FID',0,0,'' union all
  select 10037,0,8,'FHFKFS','付款方式',3,1,1,0,1,'-105','FName',918101,0,'' union all
  select 10037,0,9,'FHHeJi','运费合计',2,1,1,0,1,'','',0,2,'' union all
  select 10037,0,10,'FHYiShouKuan','已收款',2,1,1,0,1,'','',0,2,'' union all
  select 10037,0,11,'FHZhuangTai','状态',1,1,1,0,1,'','',0,0,'' union all
  select 10037,0,12,'FBiller','制单人',1,1,1,1,1,'','',0,0,'' union all
  select 10037,0,13,'FID','FID',7,0,0,1,1,'','',0,0,''
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit)
  values(10007,'10007',-6,1,'收款单','收款单','BsShouKuanDan',0,'',0,'','','PelbeNor.ValmeVex.dll','PelbeNor.ValmeVex.BaseEditTrans')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue)
  select 10007,0,1,'FNo','单号',1,1,1,0,1,'','',0,0,'' union all
  select 10007,0,2,'FHDate','日期',6,1,1,0,1,'','',0,0,'' union all
  select 10007,0,3,'FHZhanDianNo','站点',1,1,1,0,0,'918201','FNo',0,0,'' union all
  select 10007,0,4,'FHZhanDianNo_FHZhanDianName','站点名称',1,1,1,1,0,'','FHSHZD',0,0,'' union all
  select 10007,0,5,'FHZhanDianNo_FHZhanDianNoID','站点ID',7,0,0,1,1,'','FID',0,0,'' union all
  select 10007,0,6,'FHCustName','客户',1,1,1,0,1,'','',0,0,'' union all
  select 10007,0,7,'FHTuoYunDanHao','托运单号',1,1,1,0,1,'','',0,0,'' union all
  select 10007,0,8,'FHShouRu','收入',2,1,1,0,1,'','',0,2,'' union all
  select 10007,0,9,'FHZhiChu','支出',2,1,1,0,1,'','',0,2,'' union all
  select 10007,0,10,'FHYuE1','上次余额',2,1,1,1,1,'','',0,2,'' union all
  select 10007,0,11,'FHYuE','余额',2,1,1,1,1,'','',0,2,'' union all
  select 10007,0,12,'FHRemark','备注',1,1,1,0,1,'','',0,0,'' union all
  select 10007,0,13,'FBiller','制单人',1,1,1,1,1,'','',0,0,'' union all
  select 10007,0,14,'FID','FID',7,0,0,1,1,'','',0,0,''
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit)
  values(10179,'10179',-6,1,'运费计算','运费计算','bstuoyundan',0,'',0,'','','PelbeNor.ValmeVex.dll','PelbeNor.ValmeVex.BaseEditTrans')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue)
  select 10179,0,1,'FNo','单号',1,1,1,0,1,'','',0,0,'' union all
  select 10179,0,2,'FHTuoYunRen','托运人',1,1,1,0,1,'','',0,0,'' union all
  select 10179,0,3,'FHJJFS','计价方式编号',1,0,0,1,0,'-105','FNo',918102,0,'' union all
  select 10179,0,4,'FHJJFS_FName','计价方式',3,1,1,0,0,'','FName',0,0,'' union all
  select 10179,0,5,'FHJJFS_FHJJFSID','计价方式ID',7,0,0,1,1,'','FID',0,0,'' union all
  select 10179,0,6,'FHJFSL','计费数量',2,1,1,0,1,'','',0,2,'' union all
  select 10179,0,7,'FHSTSL','实体数量',2,1,1,0,1,'','',0,2,'' union all
  select 10179,0,8,'FHPrice','单价',2,1,1,0,1,'','',0,4,'' union all
  select 10179,0,9,'FHYF','运费',2,1,1,0,1,'','',0,2,'' union all
  select 10179,0,10,'FHBF','保费',2,1,1,0,1,'','',0,2,'' union all
  select 10179,0,11,'FHSSFY','实收费用',2,1,1,1,1,'','',0,2,'' union all
  select 10179,0,12,'FBiller','制单人',1,1,1,1,1,'','',0,0,'' union all
  select 10179,0,13,'FID','FID',7,0,0,1,1,'','',0,0,''
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit)
  values(918201,'918201',-1,1,'收货站点','收货站点','BsShouHuoZhanDian',918201,'全部站点',-141,'','','','')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue)
  select 918201,0,1,'FNo','站点编号',1,1,1,0,1,'','',0,0,'' union all
  select 918201,0,2,'FHName','站点名称',1,1,1,0,1,'','',0,0,'' union all
  select 918201,0,3,'FHSHZD','收货站点',1,1,1,0,1,'','',0,0,'' union all
  select 918201,0,4,'FParentID','FParentID',7,0,0,1,1,'','',0,0,'' union all
  select 918201,0,5,'FID','FID',7,0,0,1,1,'','',0,0,''
GO
-- 005 payroll. 1007 employees (tree of departments, as 007 TreeDgCtl treats 1007); 10018
-- attendance, the main view of the payroll; 10025 attendance adjustments (view10025 is rebuilt
-- with the others); 10024 the attendance items view100014 adds up from bskaoqin and bskaoqinDiao;
-- 10020 the formula list (the formula grid of 20_seed_platform_templates.sql, 006 Formula's, with the
-- formula number FHNo); 10021 payroll run, 10022 payslips over BsGongZi; 10026 factory calendar grid.
-- frmFormulaEdit offers the amount fields (ColType 2) of 10021 as formula targets.
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit)
  values(1007,'1007',-1,1,'职员','职员','bszhiyuan',1007,'全部部门',-141,'','','','')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue)
  select 1007,0,1,'FNo','职员编号',1,1,1,0,1,'','',0,0,'' union all
  select 1007,0,2,'FHName','职员名称',1,1,1,0,1,'','',0,0,'' union all
  select 1007,0,3,'FHGongShi','工资公式',1,1,1,0,1,'','',0,0,'' union all
  select 1007,0,4,'FHJiBenGongZi','基本工资',2,1,1,0,1,'','',0,2,'' union all
  select 1007,0,5,'FParentID','部门',7,0,0,1,1,'','',0,0,'' union all
  select 1007,0,6,'FDeleted','FDeleted',7,0,0,1,1,'','',0,0,'-150' union all
  select 1007,0,7,'FID','FID',7,0,0,1,1,'','',0,0,''
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit)
  values(10018,'10018',-6,1,'考勤','考勤','bskaoqin',0,'',0,'','','','')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue)
  select 10018,0,1,'FNo','单号',1,1,1,0,1,'','',0,0,'' union all
  select 10018,0,2,'FHEmpNo','职员编号',1,1,1,0,0,'1007','FNo',0,0,'' union all
  select 10018,0,3,'FHEmpNo_FHName','职员名称',1,1,1,1,0,'','FHName',0,0,'' union all
  select 10018,0,4,'FHEmpNo_FHEmpNoID','职员ID',7,0,0,1,1,'','FID',0,0,'' union all
  select 10018,0,5,'FHDate','日期',6,1,1,0,1,'','',0,0,'' union all
  select 10018,0,6,'FHChuQin','出勤天数',2,1,1,0,1,'','',0,2,'' union all
  select 10018,0,7,'FHJiaBan','加班小时',2,1,1,0,1,'','',0,2,'' union all
  select 10018,0,8,'FBiller','制单人',1,1,1,1,1,'','',0,0,'' union all
  select 10018,0,9,'FID','FID',7,0,0,1,1,'','',0,0,''
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit)
  values(10025,'10025',-6,1,'考勤调整','考勤调整','bskaoqinDiao',0,'',0,'','','','')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue)
  select 10025,0,1,'FNo','单号',1,1,1,0,1,'','',0,0,'' union all
  select 10025,0,2,'FHEmpNo','职员编号',1,1,1,0,0,'1007','FNo',0,0,'' union all
  select 10025,0,3,'FHEmpNo_FHName','职员名称',1,1,1,1,0,'','FHName',0,0,'' union all
  select 10025,0,4,'FHEmpNo_FHEmpNoID','职员ID',7,0,0,1,1,'','FID',0,0,'' union all
  select 10025,0,5,'FHDate','日期',6,1,1,0,1,'','',0,0,'' union all
  select 10025,0,6,'FHChuQin','出勤天数',2,1,1,0,1,'','',0,2,'' union all
  select 10025,0,7,'FHJiaBan','加班小时',2,1,1,0,1,'','',0,2,'' union all
  select 10025,0,8,'FBiller','制单人',1,1,1,1,1,'','',0,0,'' union all
  select 10025,0,9,'FID','FID',7,0,0,1,1,'','',0,0,''
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue)
  select 10024,0,1,'FHChuQin','出勤天数',2,1,1,0,1,'','',0,2,'' union all
  select 10024,0,2,'FHJiaBan','加班小时',2,1,1,0,1,'','',0,2,''
update BsTransaction set FTransPos='PelbeNor.GZTrans.dll',FTransName='PelbeNor.GZTrans.BaseQueryTrans',FFormName='工资公式' where FID=10020
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue) values(10020,0,0,'FHNo','公式编号',1,1,0,1,1,'','',0,0,'')
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit)
  values(10021,'10021',-2,1,'工资计算','工资计算','BsGongZi',0,'',0,'PelbeNor.GZTrans.dll','PelbeNor.GZTrans.BaseQueryTrans','','')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue)
  select 10021,0,1,'FHYear','年份',7,1,1,0,1,'','',0,0,'' union all
  select 10021,0,2,'FHMonth','月份',7,1,1,0,1,'','',0,0,'' union all
  select 10021,0,3,'FHEmpNo','职员编号',1,1,1,0,0,'1007','FNo',0,0,'' union all
  select 10021,0,4,'FHEmpNo_FHName','职员名称',1,1,1,1,0,'','FHName',0,0,'' union all
  select 10021,0,5,'FHEmpNo_FHEmpNoID','职员ID',7,0,0,1,1,'','FID',0,0,'' union all
  select 10021,0,6,'FHJiBen','基本工资',2,1,1,0,1,'','',0,2,'' union all
  select 10021,0,7,'FHJiaBan','加班费',2,1,1,0,1,'','',0,2,'' union all
  select 10021,0,8,'FHShiFa','实发工资',2,1,1,0,1,'','',0,2,'' union all
  select 10021,0,9,'FID','FID',7,0,0,1,1,'','',0,0,''
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit)
  values(10022,'10022',-2,1,'工资条','工资条','BsGongZi',0,'',0,'PelbeNor.GZTrans.dll','PelbeNor.GZTrans.BaseQueryTrans','','')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue)
  select 10022,0,1,'FHYear','年份',7,1,1,0,1,'','',0,0,'' union all
  select 10022,0,2,'FHMonth','月份',7,1,1,0,1,'','',0,0,'' union all
  select 10022,0,3,'FHEmpNo','职员编号',1,1,1,0,0,'1007','FNo',0,0,'' union all
  select 10022,0,4,'FHEmpNo_FHName','职员名称',1,1,1,1,0,'','FHName',0,0,'' union all
  select 10022,0,5,'FHEmpNo_FHEmpNoID','职员ID',7,0,0,1,1,'','FID',0,0,'' union all
  select 10022,0,6,'FHJiBen','基本工资',2,1,1,0,1,'','',0,2,'' union all
  select 10022,0,7,'FHJiaBan','加班费',2,1,1,0,1,'','',0,2,'' union all
  select 10022,0,8,'FHShiFa','实发工资',2,1,1,0,1,'','',0,2,'' union all
  select 10022,0,9,'FID','FID',7,0,0,1,1,'','',0,0,''
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit)
  values(10026,'10026',-2,1,'工厂日历','工厂日历','BsRiLi',0,'',0,'','','','')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue)
  select 10026,0,1,'FHYear','年份',7,1,1,1,1,'','',0,0,'' union all
  select 10026,0,2,'FHMonth','月份',7,1,1,1,1,'','',0,0,'' union all
  select 10026,0,3,'FHDays','天数',7,1,1,1,1,'','',0,0,'' union all
  select 10026,0,4,'FHJiXin','计薪天数',7,1,1,0,1,'','',0,0,'' union all
  select 10026,0,5,'FHXinJia','休假天数',7,1,1,0,1,'','',0,0,''
insert into BsJiSuanZiLiao(FID,FHFNo,FHQianZhui,FHSum,FHNeedUpDate) values(918521,'10018','a',0,1)
insert into BsJiSuanZiLiao(FID,FHFNo,FHQianZhui,FHSum,FHNeedUpDate) values(918522,'1007','b',0,1)
insert into BsJiSuanZiLiao(FID,FHFNo,FHQianZhui,FHSum,FHNeedUpDate) values(918523,'10026','c',0,1)
insert into BsJiSuanZiLiao(FID,FHFNo,FHQianZhui,FHSum,FHNeedUpDate) values(918524,'100014','d',0,0)
GO

-- 034 cash journal. 1067 journal entry, 10117 the same with transfers between accounts (type
-- 10049) and exchange rates; 10225 receivables, 10226 payables with their generating SQL (bssql
-- 10229/10230, #FHDate# = a day of the month chosen); accounts, currencies, customers, suppliers.
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit)
  values(1067,'1067',-6,1,'现金日记账','现金日记账','BsShouKuanDan',0,'',0,'PelbeNor.XianJinZhang.dll','PelbeNor.XianJinZhang.QueryTrans','PelbeNor.XianJinZhang.dll','PelbeNor.XianJinZhang.LiuShuiZhang')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue)
  select 1067,0,1,'FNo','单号',1,1,1,0,1,'','',0,0,'' union all
  select 1067,0,2,'FHDate','日期',6,1,1,0,1,'','',0,0,'' union all
  select 1067,0,3,'FHShouZhiType','收支类型编号',1,0,0,1,0,'-105','FNo',918103,0,'' union all
  select 1067,0,4,'FHShouZhiType_FName','收支类型',3,1,1,0,0,'','FName',0,0,'' union all
  select 1067,0,5,'FHShouZhiType_FHShouZhiTypeID','收支类型ID',7,0,0,1,1,'','FID',0,0,'' union all
  select 1067,0,6,'FHZhanDianNo','帐号',1,1,1,0,0,'918202','FNo',0,0,'' union all
  select 1067,0,7,'FHZhanDianNo_FHZhanDianName','帐号名称',1,1,1,1,0,'','FHName',0,0,'' union all
  select 1067,0,8,'FHZhanDianNo_FHZhanDianNoID','帐号ID',7,0,0,1,1,'','FID',0,0,'' union all
  select 1067,0,9,'FHZhanDianNo_FHBiBie','币别',1,1,1,1,0,'','FHBiBie_FName',0,0,'' union all
  select 1067,0,10,'FHShouRu','收入',2,1,1,0,1,'','',0,2,'' union all
  select 1067,0,11,'FHZhiChu','支出',2,1,1,0,1,'','',0,2,'' union all
  select 1067,0,12,'FHYuE1','上次余额',2,1,1,1,1,'','',0,2,'' union all
  select 1067,0,13,'FHYuE','余额',2,1,1,1,1,'','',0,2,'' union all
  select 1067,0,14,'FHCustName','客户',1,1,1,0,1,'','',0,0,'' union all
  select 1067,0,15,'FHTuoYunDanHao','托运/出库单号',1,1,1,0,1,'','',0,0,'' union all
  select 1067,0,16,'FHSup','供应商',1,1,1,0,1,'','',0,0,'' union all
  select 1067,0,17,'FHRuKuNo','入库单号',1,1,1,0,1,'','',0,0,'' union all
  select 1067,0,18,'FHRemark','备注',1,1,1,0,1,'','',0,0,'' union all
  select 1067,0,19,'FHSourTypeName','源单类型',1,1,1,1,0,'-103','FDescription',0,0,'' union all
  select 1067,0,20,'FHSourTypeName_FHSourTypeID','源单类型ID',7,0,0,1,1,'','FID',0,0,'' union all
  select 1067,0,21,'FHSourID','源单ID',7,0,0,1,1,'','',0,0,'' union all
  select 1067,0,22,'FHSourNo','源单编号',1,1,1,1,1,'','',0,0,'' union all
  select 1067,0,23,'FHHuiLv','汇率',2,1,1,1,1,'','',0,4,'1' union all
  select 1067,0,24,'FHBranchID','FHBranchID',7,0,0,1,1,'','',0,0,'' union all
  select 1067,0,25,'FBiller','制单人',1,1,1,1,1,'','',0,0,'' union all
  select 1067,0,26,'FID','FID',7,0,0,1,1,'','',0,0,''
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit)
  values(10117,'10117',-6,1,'转账日记账','转账日记账','BsShouKuanDan',0,'',0,'PelbeNor.XianJinZhang.dll','PelbeNor.XianJinZhang.QueryTrans','PelbeNor.XianJinZhang.dll','PelbeNor.XianJinZhang.LiuShuiZhang')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue)
  select 10117,0,1,'FNo','单号',1,1,1,0,1,'','',0,0,'' union all
  select 10117,0,2,'FHDate','日期',6,1,1,0,1,'','',0,0,'' union all
  select 10117,0,3,'FHShouZhiType','收支类型编号',1,0,0,1,0,'-105','FNo',918103,0,'' union all
  select 10117,0,4,'FHShouZhiType_FName','收支类型',3,1,1,0,0,'','FName',0,0,'' union all
  select 10117,0,5,'FHShouZhiType_FHShouZhiTypeID','收支类型ID',7,0,0,1,1,'','FID',0,0,'' union all
  select 10117,0,6,'FHZhanDianNo','帐号',1,1,1,0,0,'918202','FNo',0,0,'' union all
  select 10117,0,7,'FHZhanDianNo_FHZhanDianName','帐号名称',1,1,1,1,0,'','FHName',0,0,'' union all
  select 10117,0,8,'FHZhanDianNo_FHZhanDianNoID','帐号ID',7,0,0,1,1,'','FID',0,0,'' union all
  select 10117,0,9,'FHZhanDianNo_FHBiBie','币别',1,1,1,1,0,'','FHBiBie_FName',0,0,'' union all
  select 10117,0,10,'FHShouRu','收入',2,1,1,0,1,'','',0,2,'' union all
  select 10117,0,11,'FHZhiChu','支出',2,1,1,0,1,'','',0,2,'' union all
  select 10117,0,12,'FHYuE1','上次余额',2,1,1,1,1,'','',0,2,'' union all
  select 10117,0,13,'FHYuE','余额',2,1,1,1,1,'','',0,2,'' union all
  select 10117,0,14,'FHCustName','客户',1,1,1,0,1,'','',0,0,'' union all
  select 10117,0,15,'FHTuoYunDanHao','托运/出库单号',1,1,1,0,1,'','',0,0,'' union all
  select 10117,0,16,'FHSup','供应商',1,1,1,0,1,'','',0,0,'' union all
  select 10117,0,17,'FHRuKuNo','入库单号',1,1,1,0,1,'','',0,0,'' union all
  select 10117,0,18,'FHRemark','备注',1,1,1,0,1,'','',0,0,'' union all
  select 10117,0,19,'FHSourTypeName','源单类型',1,1,1,1,0,'-103','FDescription',0,0,'' union all
  select 10117,0,20,'FHSourTypeName_FHSourTypeID','源单类型ID',7,0,0,1,1,'','FID',0,0,'' union all
  select 10117,0,21,'FHSourID','源单ID',7,0,0,1,1,'','',0,0,'' union all
  select 10117,0,22,'FHSourNo','源单编号',1,1,1,1,1,'','',0,0,'' union all
  select 10117,0,23,'FHHuiLv','汇率',2,1,1,1,1,'','',0,4,'1' union all
  select 10117,0,24,'FHBranchID','FHBranchID',7,0,0,1,1,'','',0,0,'' union all
  select 10117,0,25,'FBiller','制单人',1,1,1,1,1,'','',0,0,'' union all
  select 10117,0,26,'FID','FID',7,0,0,1,1,'','',0,0,'' union all
  select 10117,0,27,'FHZHChu','转出帐号',1,1,1,0,0,'918202','FNo',0,0,'' union all
  select 10117,0,28,'FHZHChu_FHZHChuName','转出帐号名称',1,1,1,1,0,'','FHName',0,0,'' union all
  select 10117,0,29,'FHZHChu_FHZHChuID','转出帐号ID',7,0,0,1,1,'','FID',0,0,'' union all
  select 10117,0,30,'FHZHChu_FHBiBieChu','转出币别',1,1,1,1,0,'','FHBiBie_FName',0,0,'' union all
  select 10117,0,31,'FHYuE1Chu','转出上次余额',2,1,1,1,1,'','',0,2,'' union all
  select 10117,0,32,'FHYuEChu','转出余额',2,1,1,1,1,'','',0,2,''
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit)
  values(10225,'10225',-6,1,'应收款','应收款','SSYingShouKuan',0,'',0,'PelbeNor.XianJinZhang.dll','PelbeNor.XianJinZhang.QueryTrans','PelbeNor.XianJinZhang.dll','PelbeNor.XianJinZhang.YingShouKuan')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue)
  select 10225,0,1,'FNo','单号',1,1,1,0,1,'','',0,0,'' union all
  select 10225,0,2,'FHDate','日期',6,1,1,0,1,'','',0,0,'' union all
  select 10225,0,3,'FHKHBH','客户编号',1,1,1,0,0,'918204','FNo',0,0,'' union all
  select 10225,0,4,'FHKHBH_FHName','客户名称',1,1,1,1,0,'','FHName',0,0,'' union all
  select 10225,0,5,'FHKHBH_FHKHBHID','客户ID',7,0,0,1,1,'','FID',0,0,'' union all
  select 10225,0,6,'FHYSK','应收款',2,1,1,0,1,'','',0,2,'' union all
  select 10225,0,7,'FHYSKuan','已收款',2,1,1,0,1,'','',0,2,'' union all
  select 10225,0,8,'FHWSK','未收款',2,1,1,0,1,'','',0,2,'' union all
  select 10225,0,9,'FHSourNo','源单编号',1,1,1,0,1,'','',0,0,'' union all
  select 10225,0,10,'FID','FID',7,0,0,1,1,'','',0,0,''
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit)
  values(10226,'10226',-6,1,'应付款','应付款','SSYingFuKuan',0,'',0,'PelbeNor.XianJinZhang.dll','PelbeNor.XianJinZhang.QueryTrans','PelbeNor.XianJinZhang.dll','PelbeNor.XianJinZhang.YingFuKuan')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue)
  select 10226,0,1,'FNo','单号',1,1,1,0,1,'','',0,0,'' union all
  select 10226,0,2,'FHDate','日期',6,1,1,0,1,'','',0,0,'' union all
  select 10226,0,3,'FHGYSBH','供应商编号',1,1,1,0,0,'918205','FNo',0,0,'' union all
  select 10226,0,4,'FHGYSBH_FHName','供应商名称',1,1,1,1,0,'','FHName',0,0,'' union all
  select 10226,0,5,'FHGYSBH_FHGYSBHID','供应商ID',7,0,0,1,1,'','FID',0,0,'' union all
  select 10226,0,6,'FHYZK','应付款',2,1,1,0,1,'','',0,2,'' union all
  select 10226,0,7,'FHYYK','已付款',2,1,1,0,1,'','',0,2,'' union all
  select 10226,0,8,'FHWYK','未付款',2,1,1,0,1,'','',0,2,'' union all
  select 10226,0,9,'FHSourNo','源单编号',1,1,1,0,1,'','',0,0,'' union all
  select 10226,0,10,'FID','FID',7,0,0,1,1,'','',0,0,''
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit)
  values(918202,'918202',-1,1,'帐号','帐号','BsAccNo',918202,'全部帐号',-141,'','','','')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue)
  select 918202,0,1,'FNo','帐号',1,1,1,0,1,'','',0,0,'' union all
  select 918202,0,2,'FHName','帐号名称',1,1,1,0,1,'','',0,0,'' union all
  select 918202,0,3,'FHBiBie','币别编号',1,1,1,0,0,'918203','FNo',0,0,'' union all
  select 918202,0,4,'FHBiBie_FName','币别',1,1,1,1,0,'','FName',0,0,'' union all
  select 918202,0,5,'FHBiBie_FHBiBieID','币别ID',7,0,0,1,1,'','FID',0,0,'' union all
  select 918202,0,6,'FHBranchID','FHBranchID',7,0,0,1,1,'','',0,0,'' union all
  select 918202,0,7,'FParentID','FParentID',7,0,0,1,1,'','',0,0,'' union all
  select 918202,0,8,'FID','FID',7,0,0,1,1,'','',0,0,''
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit)
  values(918203,'918203',-1,1,'币别','币别','PelbeNorBiBie',918203,'全部币别',-141,'','','','')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue)
  select 918203,0,1,'FNo','币别编号',1,1,1,0,1,'','',0,0,'' union all
  select 918203,0,2,'FName','币别',1,1,1,0,1,'','',0,0,'' union all
  select 918203,0,3,'FHRate','汇率',2,1,1,0,1,'','',0,4,'' union all
  select 918203,0,4,'FParentID','FParentID',7,0,0,1,1,'','',0,0,'' union all
  select 918203,0,5,'FID','FID',7,0,0,1,1,'','',0,0,''
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit)
  values(918204,'918204',-1,1,'客户','客户','bscust',918204,'全部客户',-141,'','','','')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue)
  select 918204,0,1,'FNo','客户编号',1,1,1,0,1,'','',0,0,'' union all
  select 918204,0,2,'FHName','客户名称',1,1,1,0,1,'','',0,0,'' union all
  select 918204,0,3,'FParentID','FParentID',7,0,0,1,1,'','',0,0,'' union all
  select 918204,0,4,'FID','FID',7,0,0,1,1,'','',0,0,''
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit)
  values(918205,'918205',-1,1,'供应商','供应商','BsSupp',918205,'全部供应商',-141,'','','','')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue)
  select 918205,0,1,'FNo','供应商编号',1,1,1,0,1,'','',0,0,'' union all
  select 918205,0,2,'FHName','供应商名称',1,1,1,0,1,'','',0,0,'' union all
  select 918205,0,3,'FParentID','FParentID',7,0,0,1,1,'','',0,0,'' union all
  select 918205,0,4,'FID','FID',7,0,0,1,1,'','',0,0,''
GO

-- the lists the drop-downs read (bssubmessage under tgroup categories of FType -105)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918101,'918101','付款方式',-105,0)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918102,'918102','计价方式',-105,0)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918103,'918103','收支类型',-105,0)
insert into bssubmessage(FID,FNo,FName,FParentID) values(918111,'01','现金',918101)
insert into bssubmessage(FID,FNo,FName,FParentID) values(918112,'02','支票',918101)
insert into bssubmessage(FID,FNo,FName,FParentID) values(918113,'03','到付',918101)
insert into bssubmessage(FID,FNo,FName,FParentID) values(918114,'04','月结',918101)
insert into bssubmessage(FID,FNo,FName,FParentID) values(918121,'01','按计费数量',918102)
insert into bssubmessage(FID,FNo,FName,FParentID) values(918122,'02','按实体数量',918102)
insert into bssubmessage(FID,FNo,FName,FParentID) values(918123,'03','其他',918102)
insert into bssubmessage(FID,FNo,FName,FParentID) values(918131,'01','收入',918103)
insert into bssubmessage(FID,FNo,FName,FParentID) values(918132,'02','支出',918103)
insert into bssubmessage(FID,FNo,FName,FParentID) values(10049,'03','转账',918103)

-- receivables / payables of the month chosen, from the deliveries and receipts still open
insert into bssql(FID,FKey,FSQL) values(10229,'AutoCreate','declare @FID int
select @FID=FID from BsMaxID where FTable=''SSYingShouKuan''
insert into SSYingShouKuan(FID,FNo,FHDate,FHKHBHID,FHYSK,FHYSKuan,FHWSK,FHSourID,FHSourNo)
select isnull(@FID,0)+a.FID,a.FNo,a.FHDate,a.FHCustNoID,a.FHWeiShou,0,a.FHWeiShou,a.FID,a.FNo from StStoreOut a
where a.FHWeiShou>0 and year(a.FHDate)=year(''#FHDate#'') and month(a.FHDate)=month(''#FHDate#'')
and not exists(select * from SSYingShouKuan b where b.FHSourID=a.FID)
update BsMaxID set FID=(select isnull(max(FID),0) from SSYingShouKuan) where FTable=''SSYingShouKuan''')
insert into bssql(FID,FKey,FSQL) values(10230,'AutoCreate','declare @FID int
select @FID=FID from BsMaxID where FTable=''SSYingFuKuan''
insert into SSYingFuKuan(FID,FNo,FHDate,FHGYSBHID,FHYZK,FHYYK,FHWYK,FHSourID,FHSourNo)
select isnull(@FID,0)+a.FID,a.FNo,a.FHDate,a.FHSupID,a.FHWeiFu,0,a.FHWeiFu,a.FID,a.FNo from StInStore a
where a.FHWeiFu>0 and year(a.FHDate)=year(''#FHDate#'') and month(a.FHDate)=month(''#FHDate#'')
and not exists(select * from SSYingFuKuan b where b.FHSourID=a.FID)
update BsMaxID set FID=(select isnull(max(FID),0) from SSYingFuKuan) where FTable=''SSYingFuKuan''')

-- menus under the business group 100: 货运, 工资, 现金; 工厂日历 is 005's menu handler
insert into tgroup(FID,FNo,FName,FType,FParentID) select 100,'10','业务',-100,0 where not exists(select * from tgroup where FID=100)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918001,'918001','货运',-100,100)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918011,'918011','托运单',-100,918001)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918012,'918012','收款单',-100,918001)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918013,'918013','运费计算',-100,918001)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918014,'918014','收货站点',-100,918001)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918002,'918002','工资',-100,100)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918021,'918021','职员',-100,918002)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918022,'918022','考勤',-100,918002)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918023,'918023','考勤调整',-100,918002)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918024,'918024','工资公式',-100,918002)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918025,'918025','工资计算',-100,918002)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918026,'918026','工资条',-100,918002)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918027,'918027','工厂日历',-100,918002)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918003,'918003','现金',-100,100)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918031,'918031','现金日记账',-100,918003)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918032,'918032','转账日记账',-100,918003)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918033,'918033','应收款',-100,918003)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918034,'918034','应付款',-100,918003)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918035,'918035','帐号',-100,918003)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918036,'918036','币别',-100,918003)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) values(918011,'918011',918011,10037,1)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) values(918012,'918012',918012,10007,2)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) values(918013,'918013',918013,10179,3)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) values(918014,'918014',918014,918201,4)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) values(918021,'918021',918021,1007,1)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) values(918022,'918022',918022,10018,2)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) values(918023,'918023',918023,10025,3)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) values(918024,'918024',918024,10020,4)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) values(918025,'918025',918025,10021,5)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) values(918026,'918026',918026,10022,6)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex,FHTransName,FHTransType,FHKey)
  values(918027,'918027',918027,0,7,'PelbeNor.GZTrans.dll','PelbeNor.GZTrans.MainFormManuClick','GongChangRiLi')
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) values(918031,'918031',918031,1067,1)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) values(918032,'918032',918032,10117,2)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) values(918033,'918033',918033,10225,3)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) values(918034,'918034',918034,10226,4)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) values(918035,'918035',918035,918202,5)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) values(918036,'918036',918036,918203,6)
GO

-- sample records: two stations (Admin works at the first), a note not yet paid and a paid one;
-- two accounts with an opening balance, a customer and a supplier with an open delivery / receipt
-- and a prepayment / advance in January 2026; two employees on formula 0001 with January
-- attendance (and an overtime adjustment); formula 0001: base pay, overtime at 20 an hour, total.
insert into BsShouHuoZhanDian(FID,FNo,FHName,FHSHZD) values(918401,'001','总站','总站')
insert into BsShouHuoZhanDian(FID,FNo,FHName,FHSHZD) values(918402,'002','城东站','城东站')
update bsuser set FHZDNoID=918401 where FID=1 and FHZDNoID=0
insert into bstuoyundan(FID,FNo,FHDate,FHTYDH,FHTuoYunRen,FHFHZDNoID,FHFKFS,FHHeJi,FHYiShouKuan) values(918411,'TY0001','2026-01-10','TY0001','王先生',918401,'到付',120,0)
insert into bstuoyundan(FID,FNo,FHDate,FHTYDH,FHTuoYunRen,FHFHZDNoID,FHFKFS,FHHeJi,FHYiShouKuan) values(918412,'TY0002','2026-01-11','TY0002','李女士',918401,'现金',80,80)
insert into PelbeNorBiBie(FID,FNo,FName,FHRate) values(918421,'RMB','人民币',1)
insert into PelbeNorBiBie(FID,FNo,FName,FHRate) values(918422,'USD','美元',7.2)
insert into BsAccNo(FID,FNo,FHName,FHBiBieID) values(918431,'1001','现金',918421)
insert into BsAccNo(FID,FNo,FHName,FHBiBieID) values(918432,'1002','美元户',918422)
insert into BsShouKuanDan(FID,FNo,FHDate,FHZhanDianNoID,FHShouZhiTypeID,FHShouRu,FHYuE,FHRemark) values(918435,'QC0001','2026-01-01',918431,918131,1000,1000,'期初')
insert into bscust(FID,FNo,FHName) values(918451,'001','客户甲')
insert into BsSupp(FID,FNo,FHName) values(918452,'001','供应商甲')
insert into StStoreOut(FID,FNo,FHDate,FHCustNoID,FHWeiShou) values(918461,'CK0001','2026-01-15',918451,500)
insert into StInStore(FID,FNo,FHDate,FHSupID,FHWeiFu) values(918462,'RK0001','2026-01-16',918452,400)
insert into SSYuFuKuan(FID,FNo,FHFKRQ,FHKHBHID,FHYFK,FHWYK) values(918465,'YF0001','2026-01-05',918451,300,300)
insert into SSYuZhiKuan(FID,FNo,FHZFRQ,FHGYSBHID,FHYZK,FHWYK) values(918466,'YZ0001','2026-01-06',918452,100,100)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(918301,'01','办公室',1007,0)
insert into bsdept(FID,FNo,FName) values(918301,'01','办公室')
insert into bszhiyuan(FID,FNo,FHName,FParentID,FHGongShi,FHJiBenGongZi) values(918501,'001','张三',918301,'0001',3000)
insert into bszhiyuan(FID,FNo,FHName,FParentID,FHGongShi,FHJiBenGongZi) values(918502,'002','李四',918301,'0001',2500)
insert into bskaoqin(FID,FNo,FHEmpNoID,FHDate,FHChuQin,FHJiaBan) values(918511,'KQ0001',918501,'2026-01-31',22,10)
insert into bskaoqin(FID,FNo,FHEmpNoID,FHDate,FHChuQin,FHJiaBan) values(918512,'KQ0002',918502,'2026-01-31',21,5)
insert into bskaoqinDiao(FID,FNo,FHEmpNoID,FHDate,FHChuQin,FHJiaBan) values(918513,'TZ0001',918501,'2026-01-31',0,2)
insert into BsFormuText(FNo,FName) values('0001','标准工资')
insert into BsFormu(FHNo,FHTempID,FHMapName,FHText,FHFormu,FHZXSX) values('0001',10021,'FHJiBen','b.FHJiBenGongZi','b.FHJiBenGongZi',1)
insert into BsFormu(FHNo,FHTempID,FHMapName,FHText,FHFormu,FHZXSX) values('0001',10021,'FHJiaBan','d.FHJiaBan*20','d.FHJiaBan*20',2)
insert into BsFormu(FHNo,FHTempID,FHMapName,FHText,FHFormu,FHZXSX) values('0001',10021,'FHShiFa','b.FHJiBenGongZi+d.FHJiaBan*20','b.FHJiBenGongZi+d.FHJiaBan*20',3)
-- id counters (BsMaxID): past the sample rows
insert into BsMaxID(FTable,FID) values('bstuoyundan',918412)
insert into BsMaxID(FTable,FID) values('BsShouHuoZhanDian',918402)
insert into BsMaxID(FTable,FID) values('BsShouKuanDan',918435)
insert into BsMaxID(FTable,FID) values('BsAccNo',918432)
insert into BsMaxID(FTable,FID) values('PelbeNorBiBie',918422)
insert into BsMaxID(FTable,FID) values('SSYingShouKuan',0)
insert into BsMaxID(FTable,FID) values('SSYingFuKuan',0)
insert into BsMaxID(FTable,FID) values('bskaoqin',918512)
insert into BsMaxID(FTable,FID) values('bskaoqinDiao',918513)
insert into BsMaxID(FTable,FID) select 'bscust',0 where not exists(select * from BsMaxID where FTable='bscust')
insert into BsMaxID(FTable,FID) select 'BsSupp',0 where not exists(select * from BsMaxID where FTable='BsSupp')
insert into BsMaxID(FTable,FID) select 'bszhiyuan',0 where not exists(select * from BsMaxID where FTable='bszhiyuan')
update BsMaxID set FID=918451 where FTable='bscust' and FID<918451
update BsMaxID set FID=918452 where FTable='BsSupp' and FID<918452
update BsMaxID set FID=918502 where FTable='bszhiyuan' and FID<918502
GO
