-- Business tables that more than one module reads (one create table per table, one column a line:
-- a module that needs another column adds it to the statement here). Base data has the shape the
-- form definition (006 TextEditTrans) gives it: FID, FNo, FHName, FBiller, FParentID (tree group),
-- FHBranchID, FDeleted (-150 in use, -151 stopped), FHCDate, FHNamePingYin (pinyin initials).

-- items: 002, 003 (FHDanJia price, FHZheKou discount), 016, 024, 027 (FHSuppNoID supplier, FHTiQianQi lead time in days), 033
create table bsitem (
  FID int not null primary key,
  FNo varchar(100) not null default(''),
  FHName varchar(200) not null default(''),
  FBiller varchar(50) not null default(''),
  FParentID int not null default(0),
  FHBranchID int not null default(0),
  FDeleted int not null default(-150),
  FHCDate datetime not null default(getdate()),
  FHNamePingYin varchar(200) not null default(''),
  FHMoudle varchar(100) not null default(''),
  FHUnit varchar(50) not null default(''),
  FHPrice decimal(28,14) not null default(0),
  FHFenLeiID int not null default(0),
  FHShengChanTime varchar(200) not null default(''),
  FHSHSJ varchar(200) not null default(''),
  FHStGz decimal(28,14) not null default(0),
  FHStTime decimal(28,14) not null default(0),
  FHBianDong decimal(28,14) not null default(0),
  FHGongDing decimal(28,14) not null default(0),
  FHDanJia decimal(28,10) not null default(0),
  FHZheKou decimal(28,10) not null default(1),
  FHSuppNoID int not null default(0),
  FHTiQianQi int not null default(0)
)
-- stores: 001, 002, 003, 016, 045 (FHBuMenID = the branch that keeps the store, FHLevel = price level A-D of a shop)
create table bsstore (
  FID int not null primary key,
  FNo varchar(100) not null default(''),
  FHName varchar(200) not null default(''),
  FBiller varchar(50) not null default(''),
  FParentID int not null default(0),
  FHBranchID int not null default(0),
  FDeleted int not null default(-150),
  FHCDate datetime not null default(getdate()),
  FHNamePingYin varchar(200) not null default(''),
  FHBuMenID int not null default(0),
  FHDJBHQZ varchar(20) not null default(''),
  FHLevel varchar(10) not null default('A')
)
-- customers: 002, 010, 029, 034, 039, 047 (FNo, FHName, FHPh, FHMail, FParentID); 032 call centre
-- (contact FHZJS, phones FHGSDH/FHKHDH3, FHJGID 0 = a contact person, entry, reception and
-- callback fields); 041 (status FHKHZTID from CrmJieDian, contact history FHLiShi)
create table bscust (FID int not null primary key, FNo varchar(100) not null default(''), FHName varchar(200) not null default(''),
  FParentID int not null default(0), FDeleted int not null default(-150), FBiller varchar(50) not null default(''),
  FHCDate datetime not null default(getdate()), FHNamePingYin varchar(200) not null default(''), FHBranchID int not null default(0),
  FHPh varchar(50) not null default(''), FHMail varchar(200) not null default(''),
  FHZJS varchar(100) not null default(''), FHGSDH varchar(50) not null default(''), FHKHDH3 varchar(50) not null default(''),
  FHweb varchar(200) not null default(''), FHJGID int not null default(0), FHLRRY varchar(50) not null default(''),
  FHJDSJ varchar(30) not null default(''), FHHFSJ varchar(30) not null default(''), FHLDCS int not null default(0),
  FHBZ varchar(500) not null default(''),
  FHKHZTID int not null default(0), FHLiShi varchar(4000) not null default(''))

-- suppliers: 016 (purchase order, receipt), 034
create table BsSupp (
  FID int not null primary key,
  FNo varchar(100) not null default(''),
  FHName varchar(200) not null default(''),
  FBiller varchar(50) not null default(''),
  FParentID int not null default(0),
  FHBranchID int not null default(0),
  FDeleted int not null default(-150),
  FHCDate datetime not null default(getdate()),
  FHNamePingYin varchar(200) not null default('')
)
-- bills of material: 002, 016, 024, 027 (FHZhuangTaiID 7 = in force; FHQty = the quantity the lines make)
create table bsbom (
  FID int not null primary key,
  FNo varchar(100) not null default(''),
  FBiller varchar(50) not null default(''),
  FParentID int not null default(0),
  FHBranchID int not null default(0),
  FHCDate datetime not null default(getdate()),
  FHItemNoID int not null default(0),
  FHQty decimal(28,14) not null default(1),
  FHZhuangTaiID int not null default(0),
  FHDeptID int not null default(0)
)
create table BsBomEntry (
  FEID int not null default(0),
  FEIndex int not null default(0),
  FEItemNoID int not null default(0),
  FEQty decimal(28,14) not null default(0)
)
-- sales and purchase orders: 016 (barcode source orders, 1023 purchase order), 027
create table SaOrder (
  FID int not null primary key,
  FNo varchar(100) not null default(''),
  FBiller varchar(50) not null default(''),
  FParentID int not null default(0),
  FHBranchID int not null default(0),
  FHCDate datetime not null default(getdate())
)
-- sales order lines: 027 (item, quantity, delivery date FEJiaoHuoTime)
create table SaOrderEntry (FEID int not null,
  FEIndex int not null default(0),
  FEItemNoID int not null default(0),
  FEQty decimal(28,10) not null default(0),
  FEJiaoHuoTime datetime null)
create table PuOrder (
  FID int not null primary key,
  FNo varchar(100) not null default(''),
  FBiller varchar(50) not null default(''),
  FParentID int not null default(0),
  FHBranchID int not null default(0),
  FHCDate datetime not null default(getdate()),
  FHcaigoutt datetime null,
  FHBsSuppnoID int not null default(0)
)
create table PuOrderEntry (
  FEID int not null default(0),
  FEIndex int not null default(0),
  FEitemNoID int not null default(0),
  FEqty decimal(28,14) not null default(0),
  FEprice decimal(28,14) not null default(0),
  FEamount decimal(28,14) not null default(0),
  FEJHDate datetime null,
  FESourTypeID int not null default(0),
  FESourID int not null default(0),
  FESourIndex int not null default(0),
  FESourNo varchar(100) not null default('')
)
-- stock issue (1043) and receipt (1006) bills: 002, 016, 034
create table StStoreOut (
  FID int not null primary key,
  FNo varchar(100) not null default(''),
  FBiller varchar(50) not null default(''),
  FParentID int not null default(0),
  FHBranchID int not null default(0),
  FHCDate datetime not null default(getdate()),
  FHDate datetime null,
  FHCustNoID int not null default(0),
  FHDeptNoID int not null default(0),
  FHWeiShou decimal(28,14) not null default(0),
  FHRemark varchar(500) not null default('')
)
create table StInStore (
  FID int not null primary key,
  FNo varchar(100) not null default(''),
  FBiller varchar(50) not null default(''),
  FParentID int not null default(0),
  FHBranchID int not null default(0),
  FHCDate datetime not null default(getdate()),
  FHDate datetime null,
  FHSupID int not null default(0),
  FHSelStNoID int not null default(0),
  FHWeiFu decimal(28,14) not null default(0),
  FHRemark varchar(500) not null default('')
)
-- employees: 003 (FNo, FHName), 005 (FHGongShi formula, FHJiBenGongZi base pay), 044 (FHSX); 032: extension FHFenji and the mail
-- account of the employee (FHYXZH, FHYXMM, FHSMTP). bsuser.FHEmpNoID points here (g_FHEmpNoID).
create table bszhiyuan (FID int not null primary key, FNo varchar(100) not null default(''), FHName varchar(100) not null default(''),
  FParentID int not null default(0), FDeleted int not null default(-150), FBiller varchar(50) not null default(''),
  FHCDate datetime not null default(getdate()), FHNamePingYin varchar(100) not null default(''), FHBranchID int not null default(0),
  FHGongShi varchar(2000) not null default(''), FHSX decimal(28,10) not null default(0),
  FHFenji varchar(50) not null default(''), FHYXZH varchar(200) not null default(''), FHYXMM varchar(100) not null default(''),
  FHSMTP varchar(200) not null default(''), FHJiBenGongZi decimal(18,2) not null default(0))
GO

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
