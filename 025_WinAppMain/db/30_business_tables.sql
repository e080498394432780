-- Business tables that more than one module reads, created once; a module that needs another
-- column adds it to the create statement here. Base-data tables carry FID, FNo, FHName, the
-- group FParentID, FDeleted (-150 in use, -151 stopped), FBiller, FHBranchID, FHNamePingYin.

-- stores: FHBuMenID = the branch (PelbeNorBranch closure) that keeps the store, FHLevel = the
-- price level (A-D) of a shop's sales
create table BsStore (FID int not null primary key, FNo varchar(50) not null default(''), FHName varchar(100) not null default(''),
  FParentID int not null default(0), FDeleted int not null default(-150), FBiller varchar(50) not null default(''),
  FHBranchID int not null default(0), FHNamePingYin varchar(100) not null default(''),
  FHBuMenID int not null default(0), FHLevel varchar(10) not null default('A'))

-- goods (by item number; barcode sales, bundles)
create table BsItem (FID int not null primary key, FNo varchar(50) not null default(''), FHName varchar(100) not null default(''),
  FParentID int not null default(0), FDeleted int not null default(-150), FBiller varchar(50) not null default(''),
  FHBranchID int not null default(0), FHNamePingYin varchar(100) not null default(''),
  FHDanJia decimal(28,10) not null default(0), FHZheKou decimal(28,10) not null default(1),
  FHMoudle varchar(100) not null default(''), FHUnit varchar(20) not null default(''))

-- staff (sales assistants)
create table bszhiyuan (FID int not null primary key, FNo varchar(50) not null default(''), FHName varchar(100) not null default(''),
  FParentID int not null default(0), FDeleted int not null default(-150), FBiller varchar(50) not null default(''),
  FHBranchID int not null default(0), FHNamePingYin varchar(100) not null default(''))
GO
