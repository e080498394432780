-- Business tables that more than one module reads, one create table each, with the columns that
-- their users name. A module that needs another column adds it to the create statement here.

-- customers
create table bscust (FID int not null primary key, FNo varchar(50) not null default(''), FHName varchar(100) not null default(''),
  FParentID int not null default(0), FDeleted int not null default(-150), FBiller varchar(50) not null default(''),
  FHCDate datetime not null default(getdate()), FHNamePingYin varchar(100) not null default(''))
-- suppliers
create table BsSupp (FID int not null primary key, FNo varchar(50) not null default(''), FHName varchar(100) not null default(''),
  FParentID int not null default(0), FDeleted int not null default(-150), FBiller varchar(50) not null default(''),
  FHCDate datetime not null default(getdate()))
-- employees (template 1007; FParentID = department, bsdept/tgroup)
create table bszhiyuan (FID int not null primary key, FNo varchar(50) not null default(''), FHName varchar(100) not null default(''),
  FParentID int not null default(0), FDeleted int not null default(-150), FBiller varchar(50) not null default(''),
  FHCDate datetime not null default(getdate()), FHNamePingYin varchar(100) not null default(''),
  FHGongShi varchar(50) not null default(''), FHJiBenGongZi decimal(18,2) not null default(0))
-- stock out (sales delivery) and stock in (purchase receipt) heads
create table StStoreOut (FID int not null primary key, FNo varchar(50) not null default(''), FBiller varchar(50) not null default(''),
  FHDate datetime not null default(getdate()), FHCustNoID int not null default(0), FHWeiShou decimal(18,2) not null default(0))
create table StInStore (FID int not null primary key, FNo varchar(50) not null default(''), FBiller varchar(50) not null default(''),
  FHDate datetime not null default(getdate()), FHSupID int not null default(0), FHWeiFu decimal(18,2) not null default(0))
GO
