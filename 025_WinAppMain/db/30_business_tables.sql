-- Business tables that several modules read; one create statement per table, with the columns its users name.

-- customers: 010 (FHMail, FParentID = customer group tgroup FType 1001), 029 (FHPh), 041 (FHKHZTID, FHLiShi),
-- 002/032/034/039/047 (FID, FNo, FHName)
create table bscust (FID int not null primary key,
  FNo varchar(50) not null default(''),
  FHName varchar(100) not null default(''),
  FParentID int not null default(0),
  FHMail varchar(100) not null default(''),
  FHPh varchar(50) not null default(''),
  FHKHZTID int not null default(0),
  FHLiShi varchar(4000) not null default(''))
GO

-- items: 027 MRP (FHSuppNoID supplier, FHDanJia purchase price, FHTiQianQi lead time in days), 016/002 (FHName, FParentID)
create table bsitem (FID int not null primary key,
  FNo varchar(50) not null default(''),
  FHName varchar(100) not null default(''),
  FParentID int not null default(0),
  FHSuppNoID int not null default(0),
  FHDanJia decimal(28,10) not null default(0),
  FHTiQianQi int not null default(0))
-- bills of material: head (FHItemNoID the item made, FHQty the quantity the lines make, FHZhuangTaiID 7 = in use,
-- FHDeptID the making department) and lines (FEItemNoID, FEQty): 027, 016, 024, 002
create table bsbom (FID int not null primary key,
  FNo varchar(50) not null default(''),
  FHItemNoID int not null default(0),
  FHQty decimal(28,10) not null default(1),
  FHZhuangTaiID int not null default(0),
  FHDeptID int not null default(0))
create table BsBomEntry (FEID int not null,
  FEIndex int not null default(0),
  FEItemNoID int not null default(0),
  FEQty decimal(28,10) not null default(0))
-- sales orders: 027 (lines: item, quantity, delivery date FEJiaoHuoTime), 016
create table SaOrder (FID int not null primary key,
  FNo varchar(50) not null default(''),
  FBiller varchar(50) not null default(''))
create table SaOrderEntry (FEID int not null,
  FEIndex int not null default(0),
  FEItemNoID int not null default(0),
  FEQty decimal(28,10) not null default(0),
  FEJiaoHuoTime datetime null)
-- purchase orders: 027 (made by the MRP run per supplier), 016
create table PuOrder (FID int not null primary key,
  FNo varchar(50) not null default(''),
  FBiller varchar(50) not null default(''),
  FHCaiGouTT datetime null,
  FHBsSuppNoID int not null default(0))
create table PuOrderEntry (FEID int not null,
  FEIndex int not null default(0),
  FEItemNoID int not null default(0),
  FEQty decimal(28,10) not null default(0),
  FEPrice decimal(28,10) not null default(0),
  FEAmount decimal(28,10) not null default(0),
  FEJHDate datetime null,
  FESourTypeID int not null default(0),
  FESourID int not null default(0),
  FESourNo varchar(50) not null default(''),
  FESourIndex int not null default(0))
-- the MRP gross requirements: 027 writes them, 016 reads them
create table MrpMaoXuQiu (FHItemID int not null default(0),
  FHQty decimal(28,10) not null default(0),
  FHNeedDate datetime null,
  FHTempID int not null default(0),
  FHBillID int not null default(0),
  FHEntryID int not null default(0),
  FHBillNo varchar(50) not null default(''),
  FPTypeID int not null default(0),
  FHBomID int not null default(0),
  FHSuppID int not null default(0))
insert into BsMaxID(FTable,FID) values('PuOrder',0)
GO
