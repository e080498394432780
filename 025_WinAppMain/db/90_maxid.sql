-- Runs after every module script: the id counters (BsMaxID, read by GetMaxID) of the base-data tables that
-- several modules fill with sample rows start above the highest FID any of them used.
insert into BsMaxID(FTable,FID) select t.n,0 from (select 'bscust' n union select 'bsstore' union select 'bsitem'
  union select 'bszhiyuan' union select 'BsSupp') t where not exists(select * from BsMaxID b where b.FTable=t.n)
update BsMaxID set FID=(select max(FID) from bscust) where FTable='bscust' and FID<(select max(FID) from bscust)
update BsMaxID set FID=(select max(FID) from bsstore) where FTable='bsstore' and FID<(select max(FID) from bsstore)
update BsMaxID set FID=(select max(FID) from bsitem) where FTable='bsitem' and FID<(select max(FID) from bsitem)
update BsMaxID set FID=(select max(FID) from bszhiyuan) where FTable='bszhiyuan' and FID<(select max(FID) from bszhiyuan)
update BsMaxID set FID=(select max(FID) from BsSupp) where FTable='BsSupp' and FID<(select max(FID) from BsSupp)
GO
