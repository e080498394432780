-- Business tables that more than one module reads, each created once with the columns its users
-- name (FHName is the name column of the base data; FParentID the tree group of the base-data form,
-- FHNamePingYin the pinyin initials its grid editor writes).
create table bscust (FID int not null primary key, FNo varchar(50) not null default(''),
  FHName varchar(200) not null default(''),
  FParentID int not null default(0),
  FHNamePingYin varchar(100) not null default(''))
create table bsstore (FID int not null primary key, FNo varchar(50) not null default(''),
  FHName varchar(100) not null default(''),
  FHBuMenID int not null default(0),
  FParentID int not null default(0),
  FHNamePingYin varchar(100) not null default(''))
create table bszhiyuan (FID int not null primary key, FNo varchar(50) not null default(''),
  FHName varchar(100) not null default(''),
  FHSX decimal(18,4) not null default(0),
  FParentID int not null default(0),
  FHNamePingYin varchar(100) not null default(''))
insert into BsMaxID(FTable,FID) select 'bscust',0 where not exists(select * from BsMaxID where FTable='bscust')
insert into BsMaxID(FTable,FID) select 'bsstore',0 where not exists(select * from BsMaxID where FTable='bsstore')
insert into BsMaxID(FTable,FID) select 'bszhiyuan',0 where not exists(select * from BsMaxID where FTable='bszhiyuan')
