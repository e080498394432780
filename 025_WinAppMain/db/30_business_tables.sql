-- Business tables that more than one module reads, each created once with the columns its users
-- name (the module scripts 4x_*.sql add their own tables and rows). Base-data columns (FID, FNo,
-- FParentID, FDeleted, FBiller, FHCDate, FHNamePingYin, FHBranchID) are those the base forms save.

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

-- employees: 003 (FNo, FHName), 005 (FHGongShi), 044 (FHSX); 032: extension FHFenji and the mail
-- account of the employee (FHYXZH, FHYXMM, FHSMTP). bsuser.FHEmpNoID points here (g_FHEmpNoID).
create table bszhiyuan (FID int not null primary key, FNo varchar(100) not null default(''), FHName varchar(100) not null default(''),
  FParentID int not null default(0), FDeleted int not null default(-150), FBiller varchar(50) not null default(''),
  FHCDate datetime not null default(getdate()), FHNamePingYin varchar(100) not null default(''), FHBranchID int not null default(0),
  FHGongShi varchar(2000) not null default(''), FHSX decimal(28,10) not null default(0),
  FHFenji varchar(50) not null default(''), FHYXZH varchar(200) not null default(''), FHYXMM varchar(100) not null default(''),
  FHSMTP varchar(200) not null default(''))
GO
