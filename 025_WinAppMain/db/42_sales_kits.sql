-- Sales, distribution and kits: the modules 002 PelbeNor.FenveTra, 016 Pelbenor.SaleSystem,
-- 024 Pelbenor.BomTrans, 033 PelbeNor.SelraRel and 037 CalsaVanTrans_1001112 (their DLLs are named
-- in BsTransaction.FTransPos/FTransPosEdit). Their own tables, the two BOM procedures 024 calls, the
-- lists, templates, buttons, settings, the menu 销售配送 under the business group 业务, and a few
-- sample records. Shared tables (bsitem, bsstore, bscust, BsSupp, bsbom, ...) are in 30_business_tables.sql.
-- Ids the code does not name are in 917000-917999. Template 11 is the item list (024 frmCBPrice reads
-- its FHPrice field); 917101-917105 are stores, customers, suppliers, departments and BOMs.
-- Template 1043 (issue bill) is hooked to 002's TwoDBill, whose branches run for the accounts
-- BsSystemProfile AccountType = 'LianShuoMenZhen' and 'FenveTra'.

insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) select 100,'10','业务',-100,0,1 where not exists(select * from tgroup where FID=100)
GO

-- production / distribution bills of 002 (1101 plan, 1104 loading): one entry row per item and customer
create table PelbeNorHPSCD (FID int not null primary key, FNo varchar(100) not null default(''), FBiller varchar(50) not null default(''),
  FParentID int not null default(0), FHBranchID int not null default(0), FHCDate datetime not null default(getdate()), FHDate datetime null,
  FHBanCiID int not null default(0), FHProTypeID int not null default(0), FHRemark varchar(500) not null default(''))
create table PelbeNorHPSCDEntry (FEID int not null default(0), FEIndex int not null default(0), FEItemNoID int not null default(0),
  FECustID int not null default(0), FEQty decimal(28,14) not null default(0), FEHeJi decimal(28,14) not null default(0),
  FESendQty decimal(28,14) not null default(0), FESendHeJi decimal(28,14) not null default(0), FERuKu decimal(28,14) not null default(0),
  FEDiff decimal(28,14) not null default(0), FEBaoFei decimal(28,14) not null default(0), FSESended smallint not null default(0))
-- the bakery's material requirement per plan (read by the requisition pre-fill) and the departments' own stock
create table FenveTraMrpMaoXuQiu (FHBillID int not null default(0), FHItemID int not null default(0), FHBomID int not null default(0),
  FHQty decimal(28,14) not null default(0))
create table PelbeNorDeptStore (FID int identity(1,1) primary key, FBiller varchar(50) not null default(''), FParentID int not null default(0),
  FHDeptNoID int not null default(0), FHItemNoID int not null default(0), FHQty decimal(28,14) not null default(0))
create table BsBuMen (FID int not null primary key, FNo varchar(100) not null default(''), FHName varchar(200) not null default(''),
  FBiller varchar(50) not null default(''), FParentID int not null default(0), FHBranchID int not null default(0),
  FDeleted int not null default(-150), FHCDate datetime not null default(getdate()), FHNamePingYin varchar(200) not null default(''))
-- item prices of an outlet (tgroup FType 9 = the user groups, g_BranchID): 10085, and 1043 in a clinic account
create table PelbeNorFDYPPrice (FID int not null primary key, FBiller varchar(50) not null default(''), FParentID int not null default(0),
  FHBranchID int not null default(0), FHCDate datetime not null default(getdate()), FHMenZenID int not null default(0),
  FHItemNoID int not null default(0), FHPrice decimal(28,14) not null default(0))
-- lines of the issue (1043) and receipt (1006) bills
create table StStoreOutEntry (FEID int not null default(0), FEIndex int not null default(0), FEItemNoID int not null default(0),
  FEStNoID int not null default(0), FEBatchNo varchar(100) not null default(''), FEYingLing decimal(28,14) not null default(0),
  FEQty decimal(28,14) not null default(0), FEPrice decimal(28,14) not null default(0), FEAmount decimal(28,14) not null default(0))
create table StInStoreEntry (FEID int not null default(0), FEIndex int not null default(0), FHNo varchar(100) not null default(''),
  FEItemNoID int not null default(0), FEStNoID int not null default(0), FEQty decimal(28,14) not null default(0),
  FEPrice decimal(28,14) not null default(0), FEAmount decimal(28,14) not null default(0))
-- supplier prices by date (1023) and stock transfers (1085)
create table SupPrice (FID int not null primary key, FNo varchar(100) not null default(''), FBiller varchar(50) not null default(''),
  FParentID int not null default(0), FHCDate datetime not null default(getdate()), FHSupNoID int not null default(0))
create table SupPriceEntry (FEID int not null default(0), FEIndex int not null default(0), FEItemNoID int not null default(0),
  FEPrice decimal(28,14) not null default(0), FESXDate datetime null, FEYDate datetime null)
create table STDiaoBo (FID int not null primary key, FNo varchar(100) not null default(''), FBiller varchar(50) not null default(''),
  FParentID int not null default(0), FHBranchID int not null default(0), FHCDate datetime not null default(getdate()), FHDate datetime null,
  FHStDiaoChuID int not null default(0), FHStDiaoRuID int not null default(0), FHRemark varchar(500) not null default(''))
create table STDiaoBoEntry (FEID int not null default(0), FEIndex int not null default(0), FEItemNoID int not null default(0),
  FEBatchNo varchar(100) not null default(''), FEQty decimal(28,14) not null default(0), FEPrice decimal(28,14) not null default(0),
  FEAmount decimal(28,14) not null default(0), FESalePrice decimal(28,14) not null default(0), FESaleAmount decimal(28,14) not null default(0))
-- one row per scanned serial (10101): stock-in rows are marked FHYiChuKu when the serial leaves the store
create table TMRuKu (FID int not null primary key, FNo varchar(100) not null default(''), FBiller varchar(50) not null default(''),
  FParentID int not null default(0), FHCDate datetime not null default(getdate()), FHTime datetime null, FHQty int not null default(0),
  FHItemNoID int not null default(0), FHPrice decimal(28,14) not null default(0), FHStNoID int not null default(0),
  FHStNoChuID int not null default(0), FHSaOrderNo varchar(100) not null default(''), FHPuOrder varchar(100) not null default(''),
  FHWorkNo varchar(100) not null default(''), FHSourTypeID int not null default(0), FHSourID int not null default(0),
  FHSourNo varchar(100) not null default(''), FHYiChuKu int not null default(0))
-- 1001112: records whose history field carries on from the previous record of the same item
create table SSSZSSCCD (FID int not null primary key, FNo varchar(100) not null default(''), FBiller varchar(50) not null default(''),
  FParentID int not null default(0), FHCDate datetime not null default(getdate()), FHSJBHID int not null default(0),
  FHSRJY varchar(4000) not null default(''))
GO

-- MutiBomExpandForPeiTao MaxLevel, BomID, Level, Qty (024 QueryTrans, list 1001089): the parts needed
-- for Qty of what the BOM makes, level by level (a part that has a BOM in force, FHZhuangTaiID 7, is
-- expanded under it, down to MaxLevel levels below Level), with the stock of each part over all stores
-- and the shortage.
create procedure MutiBomExpandForPeiTao @MaxLevel int, @BomID int, @Level int, @Qty decimal(28,10)
as
begin
  set nocount on
  declare @n int
  create table #TBom (FIndex int identity(1,1), FLevel int, FEItemNoID int, FEQty decimal(28,14))
  insert into #TBom(FLevel, FEItemNoID, FEQty)
    select @Level + 1, b.FEItemNoID, @Qty * b.FEQty / a.FHQty from bsbom a, BsBomEntry b where a.FID = b.FEID and a.FID = @BomID order by b.FEIndex
  set @n = @Level + 1
  while @n < @Level + @MaxLevel and exists(select * from #TBom where FLevel = @n)
  begin
    insert into #TBom(FLevel, FEItemNoID, FEQty)
      select @n + 1, e.FEItemNoID, t.FEQty * e.FEQty / b.FHQty from #TBom t, bsbom b, BsBomEntry e
      where t.FLevel = @n and e.FEID = b.FID
        and b.FID = (select min(c.FID) from bsbom c where c.FHItemNoID = t.FEItemNoID and c.FHZhuangTaiID = 7)
      order by t.FIndex, e.FEIndex
    set @n = @n + 1
  end
  select t.FLevel, i.FNo FEItemNo, i.FHName FEItemName, i.FHMoudle FEMoudle, i.FHUnit FEUnit, t.FEQty, isnull(s.FQty, 0) FEStQty,
    case when t.FEQty > isnull(s.FQty, 0) then t.FEQty - isnull(s.FQty, 0) else 0 end FEQueQty, t.FEItemNoID
  from #TBom t inner join bsitem i on t.FEItemNoID = i.FID
    left join (select FID, sum(FQty) FQty from ststoreqty group by FID) s on t.FEItemNoID = s.FID
  order by t.FIndex
  drop table #TBom
end
GO

-- MutiCostBomExpand MaxLevel, BomID, Level (024 frmCBPrice): the parts of one batch of the BOM (its
-- FHQty) level by level with their cost: a part bought in costs quantity times its bsitem.FHPrice, a
-- part made from a BOM in force costs what its own parts cost. frmCBPrice adds up level Level+1.
create procedure MutiCostBomExpand @MaxLevel int, @BomID int, @Level int
as
begin
  set nocount on
  declare @n int
  create table #TBom (FIndex int identity(1,1), FParentIndex int, FLevel int, FEItemNoID int, FEQty decimal(28,14),
    FEPrice decimal(28,14), FEAmount decimal(28,14))
  insert into #TBom(FParentIndex, FLevel, FEItemNoID, FEQty, FEPrice, FEAmount)
    select 0, @Level + 1, b.FEItemNoID, b.FEQty, 0, 0 from bsbom a, BsBomEntry b where a.FID = b.FEID and a.FID = @BomID order by b.FEIndex
  set @n = @Level + 1
  while @n < @Level + @MaxLevel and exists(select * from #TBom where FLevel = @n)
  begin
    insert into #TBom(FParentIndex, FLevel, FEItemNoID, FEQty, FEPrice, FEAmount)
      select t.FIndex, @n + 1, e.FEItemNoID, t.FEQty * e.FEQty / b.FHQty, 0, 0 from #TBom t, bsbom b, BsBomEntry e
      where t.FLevel = @n and e.FEID = b.FID
        and b.FID = (select min(c.FID) from bsbom c where c.FHItemNoID = t.FEItemNoID and c.FHZhuangTaiID = 7)
      order by t.FIndex, e.FEIndex
    set @n = @n + 1
  end
  update t set t.FEAmount = t.FEQty * i.FHPrice from #TBom t, bsitem i where t.FEItemNoID = i.FID
  select @n = max(FLevel) from #TBom
  while @n > @Level + 1
  begin
    update t set t.FEAmount = (select sum(c.FEAmount) from #TBom c where c.FParentIndex = t.FIndex) from #TBom t
      where t.FLevel = @n - 1 and exists(select * from #TBom c where c.FParentIndex = t.FIndex)
    set @n = @n - 1
  end
  update #TBom set FEPrice = case when FEQty = 0 then 0 else FEAmount / FEQty end
  select t.FLevel, i.FNo FEItemNo, i.FHName FEItemName, t.FEQty, t.FEPrice, t.FEAmount, t.FEItemNoID, t.FIndex, t.FParentIndex
  from #TBom t inner join bsitem i on t.FEItemNoID = i.FID order by t.FIndex
  drop table #TBom
end
GO

-- lists (auxiliary data, bssubmessage by tgroup FType -105): shifts, product types (26 cake: made in
-- multiples of 35; 0 and 49 materials), BOM states (7 in force)
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) values(917901,'917901','班次',-105,0,1)
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) values(917902,'917902','产品类型',-105,0,1)
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) values(917903,'917903','BOM状态',-105,0,1)
insert into bssubmessage(FID,FNo,FName,FParentID) values(917931,'1','早班',917901),(917932,'2','晚班',917901),
  (26,'1','蛋糕',917902),(917941,'2','面包',917902),(49,'3','原料',917902),(917951,'1','草稿',917903),(7,'2','生效',917903)
-- tree groups of the base data (tgroup FType = template), the designer group, an outlet (FType 9)
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) values(917911,'01','物料',11,0,1),(917912,'01','仓库',917101,0,1),
  (917913,'01','客户',917102,0,1),(917914,'01','供应商',917103,0,1),(917915,'01','部门',917104,0,1),(917900,'9170','销售配送',-102,0,1),
  (917801,'MZ01','门诊一',9,0,1)
GO

-- forms (BsTransaction.FType: -1 tree grid, -2 grid, -4 bill, -5 report, -6 card; FHBillTypeID -141 card editor)
delete from BsTransaction where FID in (11,1042,917101,917102,917103,917104,917105,1101,1104,1043,1006,1023,1085,10087,10101,1001089,10085,1001112)
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FEntryTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit) values
  (11,'11',-1,917900,'物料','物料','bsitem','',11,'全部物料',-141,'','','',''),
  (1042,'1042',-5,917900,'物料库存','物料库存','ststoreqty','',0,'',0,'','','',''),
  (917101,'917101',-1,917900,'仓库','仓库','bsstore','',917101,'全部仓库',-141,'','','',''),
  (917102,'917102',-1,917900,'客户','客户','bscust','',917102,'全部客户',-141,'','','',''),
  (917103,'917103',-1,917900,'供应商','供应商','BsSupp','',917103,'全部供应商',-141,'','','',''),
  (917104,'917104',-1,917900,'部门','部门','BsBuMen','',917104,'全部部门',-141,'','','',''),
  (917105,'917105',-4,917900,'BOM','物料清单','bsbom','BsBomEntry',0,'',0,'','','',''),
  (1101,'1101',-4,917900,'生产分配单','生产分配单','PelbeNorHPSCD','PelbeNorHPSCDEntry',0,'',0,'PelbeNor.FenveTra.dll','PelbeNor.FenveTra.QueryTrans','PelbeNor.FenveTra.dll','PelbeNor.FenveTra.TwoDBill'),
  (1104,'1104',-4,917900,'装车单','装车单','PelbeNorHPSCD','PelbeNorHPSCDEntry',0,'',0,'PelbeNor.FenveTra.dll','PelbeNor.FenveTra.QueryTrans','PelbeNor.FenveTra.dll','PelbeNor.FenveTra.TwoDBill'),
  (1043,'1043',-4,917900,'领料出库单','领料出库单','StStoreOut','StStoreOutEntry',0,'',0,'','','PelbeNor.FenveTra.dll','PelbeNor.FenveTra.TwoDBill'),
  (1006,'1006',-4,917900,'入库单','入库单','StInStore','StInStoreEntry',0,'',0,'','','Pelbenor.SaleSystem.dll','Pelbenor.SaleSystem.BillTran'),
  (1023,'1023',-4,917900,'采购订单','采购订单','PuOrder','PuOrderEntry',0,'',0,'','','Pelbenor.SaleSystem.dll','Pelbenor.SaleSystem.BillTran'),
  (1085,'1085',-4,917900,'调拨单','调拨单','STDiaoBo','STDiaoBoEntry',0,'',0,'','','Pelbenor.SaleSystem.dll','Pelbenor.SaleSystem.BillTran'),
  (10087,'10087',-4,917900,'BOM配料','BOM配料','','',0,'',0,'','','Pelbenor.SaleSystem.dll','Pelbenor.SaleSystem.BillTran'),
  (10101,'10101',-6,917900,'条码','条码管理','TMRuKu','',0,'',0,'Pelbenor.SaleSystem.dll','Pelbenor.SaleSystem.StoreSnQuery','Pelbenor.SaleSystem.dll','Pelbenor.SaleSystem.StoreSnTrans'),
  (1001089,'1001089',-5,917900,'配套用量','配套用量','bsbom','',0,'',0,'Pelbenor.BomTrans.dll','Pelbenor.BomTrans.QueryTrans','',''),
  (10085,'10085',-2,917900,'门诊物料价格','门诊物料价格','PelbeNorFDYPPrice','',0,'',-140,'PelbeNor.SelraRel.dll','PelbeNor.SelraRel.QueryTrans','PelbeNor.SelraRel.dll','PelbeNor.SelraRel.BaseEdit'),
  (1001112,'1001112',-6,917900,'记录','记录','SSSZSSCCD','',0,'',0,'CalsaVanTrans_1001112.dll','CalsaVanTrans_1001112.QueryTransaction','CalsaVanTrans_1001112.dll','CalsaVanTrans_1001112.EditTransaction')
GO

-- the stock pick of 1042 (016's pinyin entry appends " and b.FHNamePingYIn like '<initials>%'")
delete from bssql where FID=1042
insert into bssql(FID,FKey,FFieldName,FSQL) values(1042,'','','select b.FNo FHItemNo,b.FHName FHItemName,b.FID FHItemID,b.FHMoudle,b.FHUnit,c.FNo FHStNo,c.FHName FHStName,c.FID FHStockID,a.FBatchNo FHBatchNo,a.FQty FHQty,case when a.FQty=0 then 0 else a.FAmount/a.FQty end FHPrice from ststoreqty a inner join bsitem b on a.FID=b.FID inner join bsstore c on a.FStID=c.FID where 1=1')

-- fields (BsTemplate.ColType: 1 text, 2 number, 3 drop-down, 5 check box, 6 date, 7 integer). A lookup is
-- <Field> (SelItemCls = template, or -105 with SelParentID = the list) with <Field>_<Name> rows naming the
-- picked row's columns; <Field>_<Column>ID (SelFieldName FID) is the saved column. 1101/1104 have one
-- FECust_<bscust.FID> column per customer, which 002 fills and saves itself.
delete from BsTemplate where FType in (11,917101,917102,917103,917104,917105,1101,1104,1043,1006,-1006,1023,1085,10087,10101,1001089,1042,10085,1001112)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue,FIsFilter,FUsedPinYin,FAction,FMutiLine) values
  (11,0,1,'FNo','编号',1,1,1,0,1,'','',0,0,'',1,0,'',0),
  (11,0,2,'FHName','名称',1,1,1,0,1,'','',0,0,'',1,0,'',0),
  (11,0,3,'FHMoudle','规格',1,1,1,0,1,'','',0,0,'',0,0,'',0),
  (11,0,4,'FHUnit','单位',1,1,1,0,1,'','',0,0,'',0,0,'',0),
  (11,0,5,'FHPrice','成本单价',2,1,1,0,1,'','',0,2,'',0,0,'',0),
  (11,0,6,'FHFenLei','类别编号',1,0,0,0,0,'-105','FNo',917902,0,'',0,0,'',0),
  (11,0,7,'FHFenLei_FName','类别',3,1,1,0,0,'','FName',0,0,'',0,0,'',0),
  (11,0,8,'FHFenLei_FHFenLeiID','类别ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (11,0,9,'FHShengChanTime','生产班次',1,1,1,0,1,'','',0,0,'',0,0,'',0),
  (11,0,10,'FHSHSJ','送货班次',1,1,1,0,1,'','',0,0,'',0,0,'',0),
  (11,0,11,'FHStGz','标准工资率',2,1,1,0,1,'','',0,4,'',0,0,'',0),
  (11,0,12,'FHStTime','标准工时',2,1,1,0,1,'','',0,4,'',0,0,'',0),
  (11,0,13,'FHBianDong','变动费用率',2,1,1,0,1,'','',0,4,'',0,0,'',0),
  (11,0,14,'FHGongDing','固定费用',2,1,1,0,1,'','',0,4,'',0,0,'',0),
  (11,0,15,'FHNamePingYin','拼音',1,0,0,1,1,'','',0,0,'',0,0,'',0),
  (11,0,16,'FParentID','分类',7,0,0,1,1,'','',0,0,'',0,0,'',0),
  (11,0,17,'FDeleted','使用',7,0,0,1,1,'','',0,0,'-150',0,0,'',0),
  (11,0,18,'FBiller','制单人',1,0,0,1,1,'','',0,0,'Biller',0,0,'',0),
  (11,0,19,'FID','内码',7,0,0,1,1,'','',0,0,'',0,0,'',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue,FIsFilter,FUsedPinYin,FAction,FMutiLine) values
  (917101,0,1,'FNo','编号',1,1,1,0,1,'','',0,0,'',1,0,'',0),
  (917101,0,2,'FHName','名称',1,1,1,0,1,'','',0,0,'',1,0,'',0),
  (917101,0,3,'FHBuMenID','机构ID',7,1,1,0,1,'','',0,0,'',0,0,'',0),
  (917101,0,4,'FHDJBHQZ','单号前缀',1,1,1,0,1,'','',0,0,'',0,0,'',0),
  (917101,0,5,'FHNamePingYin','拼音',1,0,0,1,1,'','',0,0,'',0,0,'',0),
  (917101,0,6,'FParentID','分类',7,0,0,1,1,'','',0,0,'',0,0,'',0),
  (917101,0,7,'FDeleted','使用',7,0,0,1,1,'','',0,0,'-150',0,0,'',0),
  (917101,0,8,'FBiller','制单人',1,0,0,1,1,'','',0,0,'Biller',0,0,'',0),
  (917101,0,9,'FID','内码',7,0,0,1,1,'','',0,0,'',0,0,'',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue,FIsFilter,FUsedPinYin,FAction,FMutiLine) values
  (917102,0,1,'FNo','编号',1,1,1,0,1,'','',0,0,'',1,0,'',0),
  (917102,0,2,'FHName','名称',1,1,1,0,1,'','',0,0,'',1,0,'',0),
  (917102,0,3,'FHNamePingYin','拼音',1,0,0,1,1,'','',0,0,'',0,0,'',0),
  (917102,0,4,'FParentID','分类',7,0,0,1,1,'','',0,0,'',0,0,'',0),
  (917102,0,5,'FDeleted','使用',7,0,0,1,1,'','',0,0,'-150',0,0,'',0),
  (917102,0,6,'FBiller','制单人',1,0,0,1,1,'','',0,0,'Biller',0,0,'',0),
  (917102,0,7,'FID','内码',7,0,0,1,1,'','',0,0,'',0,0,'',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue,FIsFilter,FUsedPinYin,FAction,FMutiLine) values
  (917103,0,1,'FNo','编号',1,1,1,0,1,'','',0,0,'',1,0,'',0),
  (917103,0,2,'FHName','名称',1,1,1,0,1,'','',0,0,'',1,0,'',0),
  (917103,0,3,'FHNamePingYin','拼音',1,0,0,1,1,'','',0,0,'',0,0,'',0),
  (917103,0,4,'FParentID','分类',7,0,0,1,1,'','',0,0,'',0,0,'',0),
  (917103,0,5,'FDeleted','使用',7,0,0,1,1,'','',0,0,'-150',0,0,'',0),
  (917103,0,6,'FBiller','制单人',1,0,0,1,1,'','',0,0,'Biller',0,0,'',0),
  (917103,0,7,'FID','内码',7,0,0,1,1,'','',0,0,'',0,0,'',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue,FIsFilter,FUsedPinYin,FAction,FMutiLine) values
  (917104,0,1,'FNo','编号',1,1,1,0,1,'','',0,0,'',1,0,'',0),
  (917104,0,2,'FHName','名称',1,1,1,0,1,'','',0,0,'',1,0,'',0),
  (917104,0,3,'FHNamePingYin','拼音',1,0,0,1,1,'','',0,0,'',0,0,'',0),
  (917104,0,4,'FParentID','分类',7,0,0,1,1,'','',0,0,'',0,0,'',0),
  (917104,0,5,'FDeleted','使用',7,0,0,1,1,'','',0,0,'-150',0,0,'',0),
  (917104,0,6,'FBiller','制单人',1,0,0,1,1,'','',0,0,'Biller',0,0,'',0),
  (917104,0,7,'FID','内码',7,0,0,1,1,'','',0,0,'',0,0,'',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue,FIsFilter,FUsedPinYin,FAction,FMutiLine) values
  (917105,0,1,'FNo','BOM编号',1,1,1,0,1,'','',0,0,'',1,0,'',0),
  (917105,0,2,'FHItemNo','产品',1,1,1,0,0,'11','FNo',0,0,'',0,0,'',0),
  (917105,0,3,'FHItemNo_FHItemName','产品名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (917105,0,4,'FHItemNo_FHItemNoID','产品ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (917105,0,5,'FHQty','数量',2,1,1,0,1,'','',0,2,'1',0,0,'',0),
  (917105,0,6,'FHZhuangTai','状态编号',1,0,0,0,0,'-105','FNo',917903,0,'',0,0,'',0),
  (917105,0,7,'FHZhuangTai_FName','状态',3,1,1,0,0,'','FName',0,0,'',0,0,'',0),
  (917105,0,8,'FHZhuangTai_FHZhuangTaiID','状态ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (917105,0,9,'FHDept','部门',1,1,1,0,0,'917104','FNo',0,0,'',0,0,'',0),
  (917105,0,10,'FHDept_FHDeptName','部门名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (917105,0,11,'FHDept_FHDeptID','部门ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (917105,0,12,'FBiller','制单人',1,1,1,1,1,'','',0,0,'Biller',0,0,'',0),
  (917105,0,13,'FID','内码',7,0,0,1,1,'','',0,0,'',0,0,'',0),
  (917105,1,14,'FEItemNo','物料',1,1,1,0,0,'11','FNo',0,0,'',0,0,'',0),
  (917105,1,15,'FEItemNo_FEItemName','物料名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (917105,1,16,'FEItemNo_FEMoudle','规格',1,1,1,1,0,'','FHMoudle',0,0,'',0,0,'',0),
  (917105,1,17,'FEItemNo_FEUnit','单位',1,1,1,1,0,'','FHUnit',0,0,'',0,0,'',0),
  (917105,1,18,'FEItemNo_FEItemNoID','物料ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (917105,1,19,'FEQty','用量',2,1,1,0,1,'','',0,4,'',0,0,'',0),
  (917105,1,20,'FEID','单据',7,0,0,1,1,'','',0,0,'',0,0,'',0),
  (917105,1,21,'FEIndex','行号',7,0,0,1,1,'','',0,0,'',0,0,'',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue,FIsFilter,FUsedPinYin,FAction,FMutiLine) values
  (1101,0,1,'FNo','单号',1,1,1,0,1,'','',0,0,'',1,0,'',0),
  (1101,0,2,'FHDate','日期',6,1,1,0,1,'','',0,0,'getdate',1,0,'',0),
  (1101,0,3,'FHBanCi','班次编号',1,0,0,0,0,'-105','FNo',917901,0,'',0,0,'',0),
  (1101,0,4,'FHBanCi_FName','班次',3,1,1,0,0,'','FName',0,0,'',0,0,'',0),
  (1101,0,5,'FHBanCi_FHBanCiID','班次ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (1101,0,6,'FHProType','产品类型编号',1,0,0,0,0,'-105','FNo',917902,0,'',0,0,'',0),
  (1101,0,7,'FHProType_FName','产品类型',3,1,1,0,0,'','FName',0,0,'',0,0,'',0),
  (1101,0,8,'FHProType_FHProTypeID','产品类型ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (1101,0,9,'FHRemark','备注',1,1,1,0,1,'','',0,0,'',0,0,'',0),
  (1101,0,10,'FBiller','制单人',1,1,1,1,1,'','',0,0,'Biller',0,0,'',0),
  (1101,0,11,'FID','内码',7,0,0,1,1,'','',0,0,'',0,0,'',0),
  (1101,1,12,'FEItemNo','货号',1,1,1,1,0,'11','FNo',0,0,'',0,0,'',0),
  (1101,1,13,'FEItemNo_FEItemName','品名',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (1101,1,14,'FEItemNo_FEItemNoID','货号ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (1101,1,15,'FEHeJi','合计',2,1,1,1,1,'','',0,2,'',0,0,'',0),
  (1101,1,16,'FECust_917301','一店',2,1,1,0,0,'','',0,2,'',0,0,'',0),
  (1101,1,17,'FECust_917302','二店',2,1,1,0,0,'','',0,2,'',0,0,'',0),
  (1101,1,18,'FECust_917303','三店',2,1,1,0,0,'','',0,2,'',0,0,'',0),
  (1101,1,19,'FEID','单据',7,0,0,1,0,'','',0,0,'',0,0,'',0),
  (1101,1,20,'FEIndex','行号',7,0,0,1,0,'','',0,0,'',0,0,'',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue,FIsFilter,FUsedPinYin,FAction,FMutiLine) values
  (1104,0,1,'FNo','单号',1,1,1,0,1,'','',0,0,'',1,0,'',0),
  (1104,0,2,'FHDate','日期',6,1,1,0,1,'','',0,0,'getdate',1,0,'',0),
  (1104,0,3,'FHBanCi','班次编号',1,0,0,0,0,'-105','FNo',917901,0,'',0,0,'',0),
  (1104,0,4,'FHBanCi_FName','班次',3,1,1,0,0,'','FName',0,0,'',0,0,'',0),
  (1104,0,5,'FHBanCi_FHBanCiID','班次ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (1104,0,6,'FHRemark','备注',1,1,1,0,1,'','',0,0,'',0,0,'',0),
  (1104,0,7,'FBiller','制单人',1,1,1,1,1,'','',0,0,'Biller',0,0,'',0),
  (1104,0,8,'FID','内码',7,0,0,1,1,'','',0,0,'',0,0,'',0),
  (1104,1,9,'FEItemNo','货号',1,1,1,1,0,'11','FNo',0,0,'',0,0,'',0),
  (1104,1,10,'FEItemNo_FEItemName','品名',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (1104,1,11,'FEItemNo_FEItemNoID','货号ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (1104,1,12,'FEOrderQty','计划数',2,1,1,1,0,'','',0,2,'',0,0,'',0),
  (1104,1,13,'FERuKu','入库数',2,1,1,0,1,'','',0,2,'',0,0,'',0),
  (1104,1,14,'FEDiff','差异',2,1,1,0,1,'','',0,2,'',0,0,'',0),
  (1104,1,15,'FEBaoFei','报废',2,1,1,0,1,'','',0,2,'',0,0,'',0),
  (1104,1,16,'FEHeJi','合计',2,1,1,1,1,'','',0,2,'',0,0,'',0),
  (1104,1,17,'FECust_917301','一店',2,1,1,0,0,'','',0,2,'',0,0,'',0),
  (1104,1,18,'FECust_917302','二店',2,1,1,0,0,'','',0,2,'',0,0,'',0),
  (1104,1,19,'FECust_917303','三店',2,1,1,0,0,'','',0,2,'',0,0,'',0),
  (1104,1,20,'FEID','单据',7,0,0,1,0,'','',0,0,'',0,0,'',0),
  (1104,1,21,'FEIndex','行号',7,0,0,1,0,'','',0,0,'',0,0,'',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue,FIsFilter,FUsedPinYin,FAction,FMutiLine) values
  (1043,0,1,'FNo','单号',1,1,1,0,1,'','',0,0,'',1,0,'',0),
  (1043,0,2,'FHDate','日期',6,1,1,0,1,'','',0,0,'getdate',1,0,'',0),
  (1043,0,3,'FHDeptNo','部门',1,1,1,0,0,'917104','FNo',0,0,'',0,0,'',0),
  (1043,0,4,'FHDeptNo_FHDeptName','部门名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (1043,0,5,'FHDeptNo_FHDeptNoID','部门ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (1043,0,6,'FHCustNo','客户',1,1,1,0,0,'917102','FNo',0,0,'',0,0,'',0),
  (1043,0,7,'FHCustNo_FHCustName','客户名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (1043,0,8,'FHCustNo_FHCustNoID','客户ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (1043,0,9,'FHRemark','备注',1,1,1,0,1,'','',0,0,'',0,0,'',0),
  (1043,0,10,'FBiller','制单人',1,1,1,1,1,'','',0,0,'Biller',0,0,'',0),
  (1043,0,11,'FID','内码',7,0,0,1,1,'','',0,0,'',0,0,'',0),
  (1043,1,12,'FEItemNo','物料',1,1,1,0,0,'11','FNo',0,0,'',0,0,'',0),
  (1043,1,13,'FEItemNo_FEItemName','物料名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (1043,1,14,'FEItemNo_FEMoudle','规格',1,1,1,1,0,'','FHMoudle',0,0,'',0,0,'',0),
  (1043,1,15,'FEItemNo_FEUnit','单位',1,1,1,1,0,'','FHUnit',0,0,'',0,0,'',0),
  (1043,1,16,'FEItemNo_FEItemNoID','物料ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (1043,1,17,'FEStNo','仓库',1,1,1,0,0,'917101','FNo',0,0,'',0,0,'',0),
  (1043,1,18,'FEStNo_FEStName','仓库名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (1043,1,19,'FEStNo_FEStNoID','仓库ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (1043,1,20,'FEBatchNo','批号',1,1,1,0,1,'','',0,0,'',0,0,'',0),
  (1043,1,21,'FEYingLing','应领',2,1,1,0,1,'','',0,2,'',0,0,'',0),
  (1043,1,22,'FEQty','数量',2,1,1,0,1,'','',0,2,'',0,0,'FEAmount,FEQty,*,FEPrice',0),
  (1043,1,23,'FEYue','部门结余',2,1,1,1,0,'','',0,2,'',0,0,'',0),
  (1043,1,24,'FEPrice','单价',2,1,1,0,1,'','',0,2,'',0,0,'FEAmount,FEQty,*,FEPrice',0),
  (1043,1,25,'FEAmount','金额',2,1,1,0,1,'','',0,2,'',0,0,'',0),
  (1043,1,26,'FEID','单据',7,0,0,1,1,'','',0,0,'',0,0,'',0),
  (1043,1,27,'FEIndex','行号',7,0,0,1,1,'','',0,0,'',0,0,'',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue,FIsFilter,FUsedPinYin,FAction,FMutiLine) values
  (1006,0,1,'FNo','单号',1,1,1,0,1,'','',0,0,'',1,0,'',0),
  (1006,0,2,'FHDate','日期',6,1,1,0,1,'','',0,0,'getdate',1,0,'',0),
  (1006,0,3,'FHSup','供应商',1,1,1,0,0,'917103','FNo',0,0,'',0,0,'',0),
  (1006,0,4,'FHSup_FHSupName','供应商名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (1006,0,5,'FHSup_FHSupID','供应商ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (1006,0,6,'FHSelStNo','仓库',1,1,1,0,0,'917101','FNo',0,0,'',0,0,'',0),
  (1006,0,7,'FHSelStNo_FHName','仓库名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (1006,0,8,'FHSelStNo_FHDJBHQZ','单号前缀',1,1,1,1,0,'','FHDJBHQZ',0,0,'',0,0,'',0),
  (1006,0,9,'FHSelStNo_FHSelStNoID','仓库ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (1006,0,10,'FHRemark','备注',1,1,1,0,1,'','',0,0,'',0,0,'',0),
  (1006,0,11,'FBiller','制单人',1,1,1,1,1,'','',0,0,'Biller',0,0,'',0),
  (1006,0,12,'FID','内码',7,0,0,1,1,'','',0,0,'',0,0,'',0),
  (1006,1,13,'FEItemNo','物料',1,1,1,0,0,'11','FNo',0,0,'',0,1,'',0),
  (1006,1,14,'FEItemNo_FEItemName','物料名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (1006,1,15,'FEItemNo_FEMoudle','规格',1,1,1,1,0,'','FHMoudle',0,0,'',0,0,'',0),
  (1006,1,16,'FEItemNo_FEUnit','单位',1,1,1,1,0,'','FHUnit',0,0,'',0,0,'',0),
  (1006,1,17,'FEItemNo_FEItemNoID','物料ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (1006,1,18,'FHNo','送货单号',1,1,1,0,1,'','',0,0,'',0,0,'',0),
  (1006,1,19,'FEStNo','仓库',1,1,1,0,0,'917101','FNo',0,0,'',0,0,'',0),
  (1006,1,20,'FEStNo_FEStName','仓库名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (1006,1,21,'FEStNo_FEStNoID','仓库ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (1006,1,22,'FEQty','数量',2,1,1,0,1,'','',0,2,'',0,0,'FEAmount,FEQty,*,FEPrice',0),
  (1006,1,23,'FEPrice','单价',2,1,1,0,1,'','',0,2,'',0,0,'FEAmount,FEQty,*,FEPrice',0),
  (1006,1,24,'FEAmount','金额',2,1,1,0,1,'','',0,2,'',0,0,'',0),
  (1006,1,25,'FEID','单据',7,0,0,1,1,'','',0,0,'',0,0,'',0),
  (1006,1,26,'FEIndex','行号',7,0,0,1,1,'','',0,0,'',0,0,'',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue,FIsFilter,FUsedPinYin,FAction,FMutiLine) values
  (-1006,0,1,'FHNo','送货单号',1,1,1,0,1,'','',0,0,'',0,0,'',0),
  (-1006,0,2,'FEItemNo','货号',1,1,1,0,1,'','',0,0,'',0,0,'',0),
  (-1006,0,3,'FEPrice','单价',2,1,1,0,1,'','',0,2,'',0,0,'',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue,FIsFilter,FUsedPinYin,FAction,FMutiLine) values
  (1023,0,1,'FNo','单号',1,1,1,0,1,'','',0,0,'',1,0,'',0),
  (1023,0,2,'FHcaigoutt','采购日期',6,1,1,0,1,'','',0,0,'getdate',1,0,'',0),
  (1023,0,3,'FHBsSuppno','供应商',1,1,1,0,0,'917103','FNo',0,0,'',0,0,'',0),
  (1023,0,4,'FHBsSuppno_FHSuppName','供应商名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (1023,0,5,'FHBsSuppno_FHBsSuppnoID','供应商ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (1023,0,6,'FBiller','制单人',1,1,1,1,1,'','',0,0,'Biller',0,0,'',0),
  (1023,0,7,'FID','内码',7,0,0,1,1,'','',0,0,'',0,0,'',0),
  (1023,1,8,'FEItemNo','物料',1,1,1,0,0,'11','FNo',0,0,'',0,0,'',0),
  (1023,1,9,'FEItemNo_FEItemName','物料名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (1023,1,10,'FEItemNo_FEMoudle','规格',1,1,1,1,0,'','FHMoudle',0,0,'',0,0,'',0),
  (1023,1,11,'FEItemNo_FEItemNoID','物料ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (1023,1,12,'FEQty','数量',2,1,1,0,1,'','',0,2,'',0,0,'FEAmount,FEQty,*,FEPrice',0),
  (1023,1,13,'FEPrice','单价',2,1,1,0,1,'','',0,2,'',0,0,'FEAmount,FEQty,*,FEPrice',0),
  (1023,1,14,'FEAmount','金额',2,1,1,0,1,'','',0,2,'',0,0,'',0),
  (1023,1,15,'FEID','单据',7,0,0,1,1,'','',0,0,'',0,0,'',0),
  (1023,1,16,'FEIndex','行号',7,0,0,1,1,'','',0,0,'',0,0,'',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue,FIsFilter,FUsedPinYin,FAction,FMutiLine) values
  (1085,0,1,'FNo','单号',1,1,1,0,1,'','',0,0,'',1,0,'',0),
  (1085,0,2,'FHDate','日期',6,1,1,0,1,'','',0,0,'getdate',1,0,'',0),
  (1085,0,3,'FHStDiaoChu','调出仓库',1,1,1,0,0,'917101','FNo',0,0,'',0,0,'',0),
  (1085,0,4,'FHStDiaoChu_FHDiaoChuName','调出仓库名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (1085,0,5,'FHStDiaoChu_FHStDiaoChuID','调出仓库ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (1085,0,6,'FHStDiaoRu','调入仓库',1,1,1,0,0,'917101','FNo',0,0,'',0,0,'',0),
  (1085,0,7,'FHStDiaoRu_FHDiaoRuName','调入仓库名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (1085,0,8,'FHStDiaoRu_FHStDiaoRuID','调入仓库ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (1085,0,9,'FHRemark','备注',1,1,1,0,1,'','',0,0,'',0,0,'',0),
  (1085,0,10,'FBiller','制单人',1,1,1,1,1,'','',0,0,'Biller',0,0,'',0),
  (1085,0,11,'FID','内码',7,0,0,1,1,'','',0,0,'',0,0,'',0),
  (1085,1,12,'FEItemNo','物料',1,1,1,0,0,'11','FNo',0,0,'',0,1,'',0),
  (1085,1,13,'FEItemNo_FEItemName','物料名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (1085,1,14,'FEItemNo_FEMoudle','规格',1,1,1,1,0,'','FHMoudle',0,0,'',0,0,'',0),
  (1085,1,15,'FEItemNo_FEUnit','单位',1,1,1,1,0,'','FHUnit',0,0,'',0,0,'',0),
  (1085,1,16,'FEItemNo_FEItemNoID','物料ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (1085,1,17,'FEBatchNo','批号',1,1,1,0,1,'','',0,0,'',0,0,'',0),
  (1085,1,18,'FEQty','数量',2,1,1,0,1,'','',0,2,'',0,0,'FEAmount,FEQty,*,FEPrice|FESaleAmount,FEQty,*,FESalePrice',0),
  (1085,1,19,'FEPrice','成本价',2,1,1,0,1,'','',0,2,'',0,0,'FEAmount,FEQty,*,FEPrice',0),
  (1085,1,20,'FEAmount','成本金额',2,1,1,0,1,'','',0,2,'',0,0,'',0),
  (1085,1,21,'FESalePrice','调拨价',2,1,1,0,1,'','',0,2,'',0,0,'FESaleAmount,FEQty,*,FESalePrice',0),
  (1085,1,22,'FESaleAmount','调拨金额',2,1,1,0,1,'','',0,2,'',0,0,'',0),
  (1085,1,23,'FEID','单据',7,0,0,1,1,'','',0,0,'',0,0,'',0),
  (1085,1,24,'FEIndex','行号',7,0,0,1,1,'','',0,0,'',0,0,'',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue,FIsFilter,FUsedPinYin,FAction,FMutiLine) values
  (10087,0,1,'FHItem','产品',1,1,1,0,0,'11','FNo',0,0,'',0,0,'',0),
  (10087,0,2,'FHItem_FHItemName','产品名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (10087,0,3,'FHItem_FHItemID','产品ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (10087,0,4,'FHQty','生产数量',2,1,1,0,1,'','',0,2,'',0,0,'',0),
  (10087,1,5,'FEItemNo','物料',1,1,1,0,0,'11','FNo',0,0,'',0,0,'',0),
  (10087,1,6,'FEItemNo_FEItemName','物料名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (10087,1,7,'FEItemNo_FEMoudle','规格',1,1,1,1,0,'','FHMoudle',0,0,'',0,0,'',0),
  (10087,1,8,'FEItemNo_FEUnit','单位',1,1,1,1,0,'','FHUnit',0,0,'',0,0,'',0),
  (10087,1,9,'FEItemNo_FEItemNoID','物料ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (10087,1,10,'FEQty','需用量',2,1,1,0,1,'','',0,2,'',0,0,'',0),
  (10087,1,11,'FEPrice','单价',2,1,1,0,1,'','',0,2,'',0,0,'',0),
  (10087,1,12,'FEAmount','金额',2,1,1,0,1,'','',0,2,'',0,0,'',0),
  (10087,1,13,'FESTQty','库存',2,1,1,0,1,'','',0,2,'',0,0,'',0),
  (10087,1,14,'FESTQtyDiff','库存差',2,1,1,0,1,'','',0,2,'',0,0,'',0),
  (10087,1,15,'FEID','单据',7,0,0,1,1,'','',0,0,'',0,0,'',0),
  (10087,1,16,'FEIndex','行号',7,0,0,1,1,'','',0,0,'',0,0,'',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue,FIsFilter,FUsedPinYin,FAction,FMutiLine) values
  (10101,0,1,'FNo','条码',1,1,1,0,1,'','',0,0,'',1,0,'',0),
  (10101,0,2,'FHQty','序号',7,1,1,1,1,'','',0,0,'',0,0,'',0),
  (10101,0,3,'FHTime','时间',1,1,1,1,1,'','',0,0,'',1,0,'',0),
  (10101,0,4,'FHItemNo','物料',1,1,1,1,0,'11','FNo',0,0,'',0,0,'',0),
  (10101,0,5,'FHItemNo_FHItemName','物料名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (10101,0,6,'FHItemNo_FHItemNoID','物料ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (10101,0,7,'FHPrice','单价',2,1,1,1,1,'','',0,2,'',0,0,'',0),
  (10101,0,8,'FHStNo','仓库',1,1,1,0,0,'917101','FNo',0,0,'',0,0,'',0),
  (10101,0,9,'FHStNo_FHName','仓库名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (10101,0,10,'FHStNo_FHStNoID','仓库ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (10101,0,11,'FHStNoChu','调出仓库',1,1,1,0,0,'917101','FNo',0,0,'',0,0,'',0),
  (10101,0,12,'FHStNoChu_FHStNoChuName','调出仓库名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (10101,0,13,'FHStNoChu_FHStNoChuID','调出仓库ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (10101,0,14,'FHSaOrderNo','销售订单',1,1,1,0,1,'','',0,0,'',0,0,'',0),
  (10101,0,15,'FHPuOrder','采购订单',1,1,1,0,1,'','',0,0,'',0,0,'',0),
  (10101,0,16,'FHWorkNo','工单',1,1,1,0,1,'','',0,0,'',0,0,'',0),
  (10101,0,17,'FHSourTypeName','来源类型',1,1,1,1,0,'','',0,0,'',0,0,'',0),
  (10101,0,18,'FHSourTypeName_FHSourTypeID','来源类型ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (10101,0,19,'FHSourNo','来源单号',1,1,1,1,1,'','',0,0,'',0,0,'',0),
  (10101,0,20,'FHSourID','来源ID',7,0,0,1,1,'','',0,0,'',0,0,'',0),
  (10101,0,21,'FHYiChuKu','已出库',5,1,1,1,1,'','',0,0,'0',0,0,'',0),
  (10101,0,22,'FBiller','制单人',1,1,1,1,1,'','',0,0,'Biller',0,0,'',0),
  (10101,0,23,'FID','内码',7,0,0,1,1,'','',0,0,'',0,0,'',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue,FIsFilter,FUsedPinYin,FAction,FMutiLine) values
  (1001089,0,1,'FLevel','层次',7,1,1,1,0,'','',0,0,'',0,0,'',0),
  (1001089,0,2,'FEItemNo','物料编号',1,1,1,1,0,'','',0,0,'',0,0,'',0),
  (1001089,0,3,'FEItemName','物料名称',1,1,1,1,0,'','',0,0,'',0,0,'',0),
  (1001089,0,4,'FEMoudle','规格',1,1,1,1,0,'','',0,0,'',0,0,'',0),
  (1001089,0,5,'FEUnit','单位',1,1,1,1,0,'','',0,0,'',0,0,'',0),
  (1001089,0,6,'FEQty','需用数量',2,1,1,1,0,'','',0,2,'',0,0,'',0),
  (1001089,0,7,'FEStQty','库存数量',2,1,1,1,0,'','',0,2,'',0,0,'',0),
  (1001089,0,8,'FEQueQty','缺料数量',2,1,1,1,0,'','',0,2,'',0,0,'',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue,FIsFilter,FUsedPinYin,FAction,FMutiLine) values
  (1042,0,1,'FHItemNo','物料编号',1,1,1,1,0,'','',0,0,'',0,0,'',0),
  (1042,0,2,'FHItemName','物料名称',1,1,1,1,0,'','',0,0,'',0,0,'',0),
  (1042,0,3,'FHMoudle','规格',1,1,1,1,0,'','',0,0,'',0,0,'',0),
  (1042,0,4,'FHUnit','单位',1,1,1,1,0,'','',0,0,'',0,0,'',0),
  (1042,0,5,'FHStNo','仓库',1,1,1,1,0,'','',0,0,'',0,0,'',0),
  (1042,0,6,'FHStName','仓库名称',1,1,1,1,0,'','',0,0,'',0,0,'',0),
  (1042,0,7,'FHBatchNo','批号',1,1,1,1,0,'','',0,0,'',0,0,'',0),
  (1042,0,8,'FHQty','库存',2,1,1,1,0,'','',0,2,'',0,0,'',0),
  (1042,0,9,'FHPrice','单价',2,1,1,1,0,'','',0,2,'',0,0,'',0),
  (1042,0,10,'FHItemID','物料ID',7,0,0,1,0,'','',0,0,'',0,0,'',0),
  (1042,0,11,'FHStockID','仓库ID',7,0,0,1,0,'','',0,0,'',0,0,'',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue,FIsFilter,FUsedPinYin,FAction,FMutiLine) values
  (10085,0,1,'FHMenZen','门诊',1,1,1,0,0,'-115','FNo',0,0,'',1,0,'',0),
  (10085,0,2,'FHMenZen_FName','门诊名称',1,1,1,1,0,'','FName',0,0,'',0,0,'',0),
  (10085,0,3,'FHMenZen_FHMenZenID','门诊ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (10085,0,4,'FHItemNo','物料',1,1,1,0,0,'11','FNo',0,0,'',0,0,'',0),
  (10085,0,5,'FHItemNo_FHItemName','物料名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (10085,0,6,'FHItemNo_FHItemNoID','物料ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (10085,0,7,'FHPrice','价格',2,1,1,0,1,'','',0,2,'',0,0,'',0),
  (10085,0,8,'FHBranch_FHBranchID','机构',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (10085,0,9,'FID','内码',7,0,0,1,1,'','',0,0,'',0,0,'',0),
  (10085,0,10,'FInDb','保存标志',7,0,0,1,0,'','',0,0,'0',0,0,'',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,FDec,DValue,FIsFilter,FUsedPinYin,FAction,FMutiLine) values
  (1001112,0,1,'FNo','编号',1,1,1,0,1,'','',0,0,'',1,0,'',0),
  (1001112,0,2,'FHSJBH','物料',1,1,1,0,0,'11','FNo',0,0,'',1,0,'',0),
  (1001112,0,3,'FHSJBH_FHName','物料名称',1,1,1,1,0,'','FHName',0,0,'',0,0,'',0),
  (1001112,0,4,'FHSJBH_FHSJBHID','物料ID',7,0,0,1,1,'','FID',0,0,'',0,0,'',0),
  (1001112,0,5,'FHSRJY','历史记录',1,1,1,0,1,'','',0,0,'',0,0,'',1),
  (1001112,0,6,'FBiller','制单人',1,1,1,1,1,'','',0,0,'Biller',0,0,'',0),
  (1001112,0,7,'FID','内码',7,0,0,1,1,'','',0,0,'',0,0,'',0)
GO

-- toolbars where the default set does not fit: the receipt's Excel import (DaoRu), the BOM explosion
-- sheet (no table: lines only), the barcode editor (each scan saves itself), the kit requirement list
-- (filled by its Filter only: no query of its own to refresh, as the rent reports)
delete from bsbutton where FHType in (1006,10087,10101) and FHInQuery=2
insert into bsbutton(FID,FHType,FHIndex,FHKey,FHName,FHItemType,FHInQuery) values
  (917531,1001089,1,'Filter','过滤',1,1),(917532,1001089,2,'Exits','退出',1,1),
  (917501,1006,1,'Add','新增',1,2),(917502,1006,2,'Save','保存',1,2),(917503,1006,3,'Delete','删除',1,2),(917504,1006,4,'AddRow','增行',1,2),
  (917505,1006,5,'DaoRu','导入',1,2),(917506,1006,6,'Exits','退出',1,2),
  (917511,10087,1,'Add','新增',1,2),(917512,10087,2,'AddRow','增行',1,2),(917513,10087,3,'Delete','删除',1,2),(917514,10087,4,'Exits','退出',1,2),
  (917521,10101,1,'Exits','退出',1,2)

-- settings (GetSysItem): default store per bill (UserStoreManage, FBillID = template), barcode scanning
insert into SysItem(FID,FNo,FParentID,FHeadText,FHValue,FHRealValue,FBillID,FHKey,FHName,FHRemark) values
  (917961,'917961',2,'按机构默认仓库','1','1',1006,'UserStoreManage','按机构默认仓库','1 新单的仓库取本机构(bsstore.FHBuMenID)的第一个仓库'),
  (917962,'917962',2,'条码扫描间隔(秒)','1','1',0,'TiaoMaQiangPinLv','条码扫描间隔','条码窗口每隔几秒检查一次扫入的条码'),
  (917963,'917963',2,'物料编号在条码中的位置','2,6','2,6',0,'ItemNoInSn','物料编号位置','开始,结束(从0起,不含结束)'),
  (917964,'917964',2,'条码长度','10','10',0,'SnLenth','条码长度','扫入这么多字符后保存'),
  (917965,'917965',2,'表格编辑全部数据','1','1',10085,'BaseEditEditAllData','表格编辑全部数据','1 修改时表格编辑窗口载入当前查询的全部行(门诊的全部物料)')
-- the allocation scheme of the loading bill (frmFenPeiFangAn)
insert into BsSystemProfile(FKey,FValue,FRemark) select 'FenveTraPengFenPeiCustID','0','分配方案:重点客户' where not exists(select * from BsSystemProfile where FKey='FenveTraPengFenPeiCustID')
insert into BsSystemProfile(FKey,FValue,FRemark) select 'FenveTraPengJunFenPei','0','分配方案:2 会批' where not exists(select * from BsSystemProfile where FKey='FenveTraPengJunFenPei')

-- menu 销售配送 under 业务: one item (tgroup FType -100 + sysmanu) per form
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) values(917001,'9170','销售配送',-100,100,1),
  (917011,'917001','物料',-100,917001,1),(917012,'917002','仓库',-100,917001,1),(917013,'917003','客户',-100,917001,1),
  (917014,'917004','供应商',-100,917001,1),(917015,'917005','部门',-100,917001,1),(917016,'917006','物料清单',-100,917001,1),
  (917017,'917007','生产分配单',-100,917001,1),(917018,'917008','装车单',-100,917001,1),(917019,'917009','领料出库单',-100,917001,1),
  (917020,'917010','入库单',-100,917001,1),(917021,'917011','采购订单',-100,917001,1),(917022,'917012','调拨单',-100,917001,1),
  (917023,'917013','BOM配料',-100,917001,1),(917024,'917014','条码管理',-100,917001,1),(917025,'917015','配套用量',-100,917001,1),
  (917026,'917016','门诊物料价格',-100,917001,1),(917027,'917017','记录',-100,917001,1)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex,FHShowEdit) values
  (917011,'917001',917011,11,1,0),(917012,'917002',917012,917101,2,0),(917013,'917003',917013,917102,3,0),(917014,'917004',917014,917103,4,0),
  (917015,'917005',917015,917104,5,0),(917016,'917006',917016,917105,6,0),(917017,'917007',917017,1101,7,0),(917018,'917008',917018,1104,8,0),
  (917019,'917009',917019,1043,9,0),(917020,'917010',917020,1006,10,0),(917021,'917011',917021,1023,11,0),(917022,'917012',917022,1085,12,0),
  (917023,'917013',917023,10087,13,1),(917024,'917014',917024,10101,14,0),(917025,'917015',917025,1001089,15,0),(917026,'917016',917026,10085,16,0),
  (917027,'917017',917027,1001112,17,0)
GO

-- sample records: a cake (category 26) and a bread, materials; three customers; two stores (the first
-- belongs to branch 0, with bill number prefix ZC); a supplier with a price; a department; the cake's
-- BOM (10 cakes: 2 flour, 1 cream, 0.5 sugar) and the cream's (1 cream: 2 milk); stock in store 01
insert into bsitem(FID,FNo,FHName,FParentID,FHMoudle,FHUnit,FHPrice,FHFenLeiID,FHShengChanTime,FHSHSJ,FHStGz,FHStTime,FHBianDong,FHGongDing) values
  (917201,'1001','奶油蛋糕',917911,'8寸','个',0,26,'早班,晚班','早班',5,0.1,1,2),
  (917202,'1002','全麦面包',917911,'','个',0,917941,'早班','早班,晚班',0,0,0,0),
  (917207,'1003','水果蛋糕',917911,'6寸','个',0,26,'早班','早班',0,0,0,0),
  (917203,'2001','面粉',917911,'','kg',4,49,'','',0,0,0,0),
  (917204,'2002','奶油',917911,'','kg',30,49,'','',0,0,0,0),
  (917205,'2003','牛奶',917911,'','kg',8,49,'','',0,0,0,0),
  (917206,'2004','白糖',917911,'','kg',6,49,'','',0,0,0,0)
update bsitem set FHNamePingYin=dbo.f_GetPy(FHName) where FID between 917201 and 917207
insert into bscust(FID,FNo,FHName,FParentID) values(917301,'C01','一店',917913),(917302,'C02','二店',917913),(917303,'C03','三店',917913)
insert into bsstore(FID,FNo,FHName,FParentID,FHBuMenID,FHDJBHQZ) values(917401,'01','总仓',917912,0,'ZC'),(917402,'02','门诊仓',917912,917801,'MZ')
insert into BsSupp(FID,FNo,FHName,FParentID) values(917511,'S01','面粉厂',917914)
insert into BsBuMen(FID,FNo,FHName,FParentID) values(917601,'01','烘焙部',917915)
update bscust set FHNamePingYin=dbo.f_GetPy(FHName) where FID between 917301 and 917303
insert into SupPrice(FID,FNo,FHSupNoID) values(917721,'JG0001',917511)
insert into SupPriceEntry(FEID,FEIndex,FEItemNoID,FEPrice,FESXDate,FEYDate) values(917721,1,917203,3.8,'2099-12-31','2000-01-01')
insert into bsbom(FID,FNo,FHItemNoID,FHQty,FHZhuangTaiID,FHDeptID) values(917701,'BOM1001',917201,10,7,917601),(917702,'BOM2002',917204,1,7,917601)
insert into BsBomEntry(FEID,FEIndex,FEItemNoID,FEQty) values(917701,1,917203,2),(917701,2,917204,1),(917701,3,917206,0.5),(917702,1,917205,2)
insert into ststoreqty(FID,FStID,FBatchNo,FQty,FAmount) values(917203,917401,'',100,400),(917204,917401,'',5,150),(917205,917401,'',20,160),(917206,917401,'',10,60)
insert into SaOrder(FID,FNo) values(917741,'XS0001')
-- a production plan of today's early shift with the bakery's material requirement for it, and the
-- bakery department's own flour (the requisition pre-fill of 1043 in the FenveTra account)
insert into PelbeNorHPSCD(FID,FNo,FBiller,FHDate,FHBanCiID,FHProTypeID) values(917751,'SC0001','Admin',dbo.formatdate(getdate()),917931,26)
insert into PelbeNorHPSCDEntry(FEID,FEIndex,FEItemNoID,FECustID,FEQty,FEHeJi) values(917751,1,917201,917301,35,35),(917751,2,917201,917302,0,35),(917751,3,917201,917303,0,35)
insert into FenveTraMrpMaoXuQiu(FHBillID,FHItemID,FHBomID,FHQty) values(917751,917203,917701,7),(917751,917204,917701,3.5),(917751,917206,917701,1.75)
insert into PelbeNorDeptStore(FBiller,FHDeptNoID,FHItemNoID,FHQty) values('Admin',917601,917203,2)
insert into PuOrder(FID,FNo,FHcaigoutt,FHBsSuppnoID) values(917742,'CG0001','2026-01-05',917511)
GO

-- id counters (GetMaxID) of the tables these forms add rows to, above the sample records
insert into BsMaxID(FTable,FID) select t.n,0 from (select 'bsitem' n union select 'bsstore' union select 'bscust' union select 'BsSupp'
  union select 'BsBuMen' union select 'bsbom' union select 'PelbeNorHPSCD' union select 'StStoreOut' union select 'StInStore'
  union select 'PuOrder' union select 'STDiaoBo' union select 'TMRuKu' union select 'PelbeNorFDYPPrice' union select 'SSSZSSCCD'
  union select 'SupPrice' union select 'SaOrder') t where not exists(select * from BsMaxID b where b.FTable=t.n)
update BsMaxID set FID=(select max(FID) from bsitem) where FTable='bsitem' and FID<(select max(FID) from bsitem)
update BsMaxID set FID=(select max(FID) from bsstore) where FTable='bsstore' and FID<(select max(FID) from bsstore)
update BsMaxID set FID=(select max(FID) from bscust) where FTable='bscust' and FID<(select max(FID) from bscust)
update BsMaxID set FID=(select max(FID) from BsSupp) where FTable='BsSupp' and FID<(select max(FID) from BsSupp)
update BsMaxID set FID=(select max(FID) from BsBuMen) where FTable='BsBuMen' and FID<(select max(FID) from BsBuMen)
update BsMaxID set FID=(select max(FID) from bsbom) where FTable='bsbom' and FID<(select max(FID) from bsbom)
update BsMaxID set FID=(select max(FID) from PelbeNorFDYPPrice) where FTable='PelbeNorFDYPPrice' and FID<(select max(FID) from PelbeNorFDYPPrice)
update BsMaxID set FID=(select max(FID) from SupPrice) where FTable='SupPrice' and FID<(select max(FID) from SupPrice)
update BsMaxID set FID=(select max(FID) from SaOrder) where FTable='SaOrder' and FID<(select max(FID) from SaOrder)
update BsMaxID set FID=(select max(FID) from PuOrder) where FTable='PuOrder' and FID<(select max(FID) from PuOrder)
GO
