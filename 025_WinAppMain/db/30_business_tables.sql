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
