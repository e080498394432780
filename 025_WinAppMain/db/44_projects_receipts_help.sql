-- Projects (044 CalsaVan.ProjectManage, 039 TalveLio), fabric stock bills (045 CalsaVan.RalveVik),
-- port documents (047 ElneRio), help entries (018 Pelbenor.PingTai.RaltaTro) and the two template
-- samples 026 SSTrans_10 / 030 CalsaVanTrans_1094: tables, templates, settings, menus under the
-- business group 100 '业务', sample rows, and the procedure of 039's Gantt chart.
-- Template ids the code tests are its own (10120 ...); the base-data forms, lookups, the help form
-- and the two samples use ids 919001-919030; tgroup/sysmanu rows 919100-919299 and 919500-919599.
-- BsTransaction.FType: -1 tree grid (FHBillTypeID -140: grid editor), -2 list with grid editor,
-- -4 bill, -5 report, -6 card, -7 pick list, -11 tree with tabs. BsTemplate.ColType: 1 text,
-- 2 decimal, 3 drop-down, 6 date, 7 integer, 12 button. A lookup is <F> (SelItemCls template,
-- or -105 with SelParentID = bssubmessage list) and rows <F>_<Col> (SelFieldName FID: a.<Col>).

-- 044 / 039: projects, tasks, allocations, work logs, expenses, documents
create table SSXMGL (FID int not null primary key, FNo varchar(50) not null default(''), FHName varchar(200) not null default(''),
  FHKHBHID int not null default(0), FHKSSJ datetime null, FHJSSJ datetime null, FHSJXDSJ datetime null, FHSJZSTASJ datetime null,
  FHYJGZL decimal(18,2) not null default(0), FHYJGZLS decimal(18,2) not null default(0), FBiller varchar(50) not null default(''),
  FParentID int not null default(0), FHNamePingYin varchar(100) not null default(''))
create table SSXMRWDY (FID int not null primary key, FNo varchar(50) not null default(''), FHName varchar(200) not null default(''),
  FParentID int not null default(0), FHNamePingYin varchar(100) not null default(''))
create table SSXMRWFP (FID int not null primary key, FNo varchar(50) not null default(''), FHDate datetime null,
  FHXMBHID int not null default(0), FHRWBHID int not null default(0), FHJHKSSJ datetime null, FHJHJSSJ datetime null,
  FHJHGZL decimal(18,2) not null default(0), FBiller varchar(50) not null default(''))
create table SSXMRWFPEntry (FEID int not null default(0), FEIndex int not null default(0), FEFPRWBHID int not null default(0),
  FEKSSJ datetime null, FEJSSJ datetime null, FEJHGS decimal(18,2) not null default(0), FEZRRID int not null default(0),
  FELowLevel int not null default(0))
create table SSGZRZ (FID int not null primary key, FNo varchar(50) not null default(''), FHGZRQ datetime null,
  FHUserID int not null default(0), FBiller varchar(50) not null default(''))
create table SSGZRZEntry (FEID int not null default(0), FEIndex int not null default(0), FEXMBHID int not null default(0),
  FERWBHID int not null default(0), FEGZYS decimal(18,2) not null default(0), FEJBSJ decimal(18,2) not null default(0),
  FESX decimal(18,4) not null default(0), FEAmount decimal(18,2) not null default(0))
create table SSJYLSXMFYD (FID int not null primary key, FNo varchar(50) not null default(''), FHDate datetime null,
  FHXMBHID int not null default(0), FHFYLXID int not null default(0), FHInQty decimal(18,2) not null default(0),
  FHOutQty decimal(18,2) not null default(0), FHSourID int not null default(0), FHSourEntryIndex int not null default(0),
  FHSourTypeID int not null default(0), FHSourNo varchar(50) not null default(''), FBiller varchar(50) not null default(''))
create table SSWenDang (FID int not null primary key, FNo varchar(50) not null default(''), FHName varchar(300) not null default(''),
  FHWJDX varchar(50) not null default(''), FBiller varchar(50) not null default(''))
create table SSWenDangBody (FID int not null primary key, FHName varchar(300) not null default(''), FHSize varchar(50) not null default(''),
  FHDate varchar(20) not null default(''), FHFile image null)

-- 045: fabric receipts and their lines (FEQtyEx_1..5 the lengths of the pieces), issues, stock-count
-- issues, transfers, stock locks; their lines point at receipt lines (FESourBillID = FEID,
-- FESourBillIndex = FEIndex); FEKCXZ keeps the picked line's dye lot.
create table BPInStore (FID int not null primary key, FNo varchar(50) not null default(''), FHDate datetime null,
  FHStNoID int not null default(0), FHInType int not null default(1), FHQty decimal(18,2) not null default(0),
  FHAmount decimal(18,2) not null default(0), FBiller varchar(50) not null default(''), FHCDate datetime not null default(getdate()))
create table BPInStoreEntry (FEID int not null default(0), FEIndex int not null default(0), FEItemNoID int not null default(0),
  FEColorID int not null default(0), FEHuaHaoNoID int not null default(0), FEFuKuan varchar(50) not null default(''),
  FEGangHao varchar(50) not null default(''), FEQtyEx_1 decimal(18,2) not null default(0), FEQtyEx_2 decimal(18,2) not null default(0),
  FEQtyEx_3 decimal(18,2) not null default(0), FEQtyEx_4 decimal(18,2) not null default(0), FEQtyEx_5 decimal(18,2) not null default(0),
  FERowQty decimal(18,2) not null default(0), FERowTiaoShu int not null default(0), FEQty decimal(18,2) not null default(0),
  FEPrice decimal(18,4) not null default(0), FEAmount decimal(18,2) not null default(0), FEIsOutStore int not null default(0),
  FESuoKu int not null default(0), FEKCXZ varchar(50) not null default(''), FESourBillID int not null default(0),
  FESourBillIndex int not null default(0))
create table BPOutStore (FID int not null primary key, FNo varchar(50) not null default(''), FHDate datetime null,
  FHStNoID int not null default(0), FBiller varchar(50) not null default(''), FHCDate datetime not null default(getdate()))
create table BPOutStorePanDian (FID int not null primary key, FNo varchar(50) not null default(''), FHDate datetime null,
  FHStNoID int not null default(0), FBiller varchar(50) not null default(''), FHCDate datetime not null default(getdate()))
create table BPSuoKuStore (FID int not null primary key, FNo varchar(50) not null default(''), FHDate datetime null,
  FHStNoID int not null default(0), FBiller varchar(50) not null default(''), FHCDate datetime not null default(getdate()))
create table BPDiaoBoStore (FID int not null primary key, FNo varchar(50) not null default(''), FHDate datetime null,
  FHStNoID int not null default(0), FHStNoInID int not null default(0), FHFInStorBillID int not null default(0),
  FBiller varchar(50) not null default(''), FHCDate datetime not null default(getdate()))
create table BPOutStoreEntry (FEID int not null default(0), FEIndex int not null default(0), FEKCXZ varchar(50) not null default(''),
  FESourBillID int not null default(0), FESourBillIndex int not null default(0), FEQty decimal(18,2) not null default(0),
  FEPrice decimal(18,4) not null default(0))
create table BPOutStorePanDianEntry (FEID int not null default(0), FEIndex int not null default(0), FEKCXZ varchar(50) not null default(''),
  FESourBillID int not null default(0), FESourBillIndex int not null default(0), FEQty decimal(18,2) not null default(0),
  FEPrice decimal(18,4) not null default(0))
create table BPDiaoBoStoreEntry (FEID int not null default(0), FEIndex int not null default(0), FEKCXZ varchar(50) not null default(''),
  FESourBillID int not null default(0), FESourBillIndex int not null default(0), FEQty decimal(18,2) not null default(0),
  FEPrice decimal(18,4) not null default(0))
create table BPSuoKuStoreEntry (FEID int not null default(0), FEIndex int not null default(0), FEKCXZ varchar(50) not null default(''),
  FESourBillID int not null default(0), FESourBillIndex int not null default(0), FEQty decimal(18,2) not null default(0),
  FEPrice decimal(18,4) not null default(0))

-- 047: containers, coils, rebar bundles, scrap
create table HuoGui (FID int not null primary key, FHNO varchar(50) not null default(''), FHRuStatusID int not null default(0),
  FHXiuRen varchar(50) not null default(''), FHXiuDate varchar(20) not null default(''), FBiller varchar(50) not null default(''))
create table juanban (FID int not null primary key, FJuanHao varchar(50) not null default(''), FCustID int not null default(0),
  FYSID int not null default(0), FMYID int not null default(0), FBiller varchar(50) not null default(''))
create table luowen (FID int not null primary key, FJuanHao varchar(50) not null default(''), FCustID int not null default(0),
  FShouHuoID int not null default(0), FYSID int not null default(0), FMYID int not null default(0), FBiller varchar(50) not null default(''))
create table FeiGang (FID int not null primary key, FNo varchar(50) not null default(''), FHName varchar(100) not null default(''),
  FHQty decimal(18,3) not null default(0), FBiller varchar(50) not null default(''))

-- 018: the help entries whose RTF text PelbeNorECKFCont keeps under the same FID
create table PelbeNorECKF (FID int not null primary key, FNo varchar(50) not null default(''), FHName varchar(200) not null default(''),
  FParentID int not null default(0), FHNamePingYin varchar(100) not null default(''))

insert into BsMaxID(FTable,FID) values('SSXMGL',2)
insert into BsMaxID(FTable,FID) values('SSXMRWDY',3)
insert into BsMaxID(FTable,FID) values('SSXMRWFP',1)
insert into BsMaxID(FTable,FID) values('SSGZRZ',0)
insert into BsMaxID(FTable,FID) values('SSJYLSXMFYD',2)
insert into BsMaxID(FTable,FID) values('SSWenDang',0)
insert into BsMaxID(FTable,FID) values('BPInStore',1)
insert into BsMaxID(FTable,FID) values('BPOutStore',0)
insert into BsMaxID(FTable,FID) values('BPOutStorePanDian',0)
insert into BsMaxID(FTable,FID) values('BPSuoKuStore',0)
insert into BsMaxID(FTable,FID) values('BPDiaoBoStore',0)
insert into BsMaxID(FTable,FID) values('PelbeNorECKF',2)
insert into BsMaxID(FTable,FID) values('HuoGui',0)
insert into BsMaxID(FTable,FID) values('juanban',0)
insert into BsMaxID(FTable,FID) values('luowen',0)
insert into BsMaxID(FTable,FID) values('FeiGang',0)
GO

-- Pro_CalsaVanMutiTaskExpand @MaxLevel, @FID (project), @Type: the task tree of a project as the
-- allocations (SSXMRWFP) build it: level 1 = the lines of the project's top allocation
-- (FHRWBHID 0), level n+1 = the lines of the allocation whose parent task is a level-n task, at
-- most @MaxLevel levels. Progress in whole percent: planned = time elapsed of the planned span,
-- actual = hours logged (SSGZRZEntry) of the planned hours; costs: planned hours times the
-- responsible person's rate, actual = the logged amounts.
-- @Type 1: the project row (FLevelString '') then the tasks in tree order (FLevelString 1, 1.2 ...).
-- @Type 2: one row of the project's totals.
create procedure Pro_CalsaVanMutiTaskExpand @MaxLevel int, @FID int, @Type int
as
begin
  set nocount on
  create table #T (fiid int identity(1,1), FLevel int, FSort varchar(400), FLevelString varchar(400), FEFPRWBHID int,
    FEKSSJ datetime, FEJSSJ datetime, FEQty decimal(18,2), FEZRRID int)
  insert into #T(FLevel,FSort,FLevelString,FEFPRWBHID,FEKSSJ,FEJSSJ,FEQty,FEZRRID)
    select 1, right('00000'+convert(varchar(10),b.FEIndex),5), convert(varchar(10),b.FEIndex), b.FEFPRWBHID, b.FEKSSJ, b.FEJSSJ, b.FEJHGS, b.FEZRRID
    from SSXMRWFP a, SSXMRWFPEntry b where a.FID=b.FEID and a.FHXMBHID=@FID and a.FHRWBHID=0
  declare @Level int
  set @Level=1
  while @Level<@MaxLevel and exists(select * from #T where FLevel=@Level)
  begin
    insert into #T(FLevel,FSort,FLevelString,FEFPRWBHID,FEKSSJ,FEJSSJ,FEQty,FEZRRID)
      select @Level+1, t.FSort+right('00000'+convert(varchar(10),b.FEIndex),5), t.FLevelString+'.'+convert(varchar(10),b.FEIndex),
        b.FEFPRWBHID, b.FEKSSJ, b.FEJSSJ, b.FEJHGS, b.FEZRRID
      from #T t, SSXMRWFP a, SSXMRWFPEntry b
      where t.FLevel=@Level and a.FHXMBHID=@FID and a.FHRWBHID=t.FEFPRWBHID and a.FID=b.FEID
    set @Level=@Level+1
  end
  select t.*, isnull((select sum(e.FEGZYS+e.FEJBSJ) from SSGZRZEntry e where e.FEXMBHID=@FID and e.FERWBHID=t.FEFPRWBHID),0) ShiYongTime,
    isnull((select sum(e.FEAmount) from SSGZRZEntry e where e.FEXMBHID=@FID and e.FERWBHID=t.FEFPRWBHID),0) FShiJiChengBen,
    t.FEQty*isnull((select z.FHSX from bszhiyuan z where z.FID=t.FEZRRID),0) FJiHuaChengBen
    into #R from #T t
  declare @KS datetime, @JS datetime, @Name varchar(200), @Qty decimal(18,2), @Used decimal(18,2)
  select @KS=FHKSSJ, @JS=FHJSSJ, @Name=FHName from SSXMGL where FID=@FID
  select @Qty=isnull(sum(FEQty),0) from #R where FLevel=1
  select @Used=isnull(sum(FEGZYS+FEJBSJ),0) from SSGZRZEntry where FEXMBHID=@FID
  if @Type=1
    select '' FSort, '' FLevelString, @Name FProjecName, '' FEFPRWBH_FHName, 0 FEFPRWBHID, @KS FEKSSJ, @JS FEJSSJ,
      case when getdate()<=@KS then 0 when getdate()>=@JS then 100 else convert(int,datediff(hour,@KS,getdate())*100/datediff(hour,@KS,@JS)) end JiHuaJinDu,
      case when @Qty<=0 then 0 when @Used>=@Qty then 100 else convert(int,@Used*100/@Qty) end ShiJiJinDu,
      @Qty FEQty, @Used ShiYongTime
    union all
    select r.FSort, r.FLevelString, @Name FProjecName, isnull(d.FHName,'') FEFPRWBH_FHName, r.FEFPRWBHID, r.FEKSSJ, r.FEJSSJ,
      case when getdate()<=r.FEKSSJ then 0 when getdate()>=r.FEJSSJ then 100 else convert(int,datediff(hour,r.FEKSSJ,getdate())*100/datediff(hour,r.FEKSSJ,r.FEJSSJ)) end,
      case when r.FEQty<=0 then 0 when r.ShiYongTime>=r.FEQty then 100 else convert(int,r.ShiYongTime*100/r.FEQty) end,
      r.FEQty, r.ShiYongTime
    from #R r left join SSXMRWDY d on r.FEFPRWBHID=d.FID
    order by FSort
  else
    select @FID FID, @Name FHName,
      case when getdate()<=@KS then 0 when getdate()>=@JS then 100 else convert(int,datediff(hour,@KS,getdate())*100/datediff(hour,@KS,@JS)) end JiHuaJinDu,
      case when @Qty<=0 then 0 when @Used>=@Qty then 100 else convert(int,@Used*100/@Qty) end ShiJiJinDu,
      @Qty FEQty, @Used ShiYongTime,
      isnull((select sum(FJiHuaChengBen) from #R where FLevel=1),0) FJiHuaChengBen,
      isnull((select sum(FEAmount) from SSGZRZEntry where FEXMBHID=@FID),0) FShiJiChengBen
  drop table #R
  drop table #T
end
GO

-- forms (designer group 919500). Lists of bills and cards take the default toolbars (-110..-114).
insert into tgroup(FID,FNo,FName,FType,FParentID) values(919500,'919500','业务单据',-102,0)
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FEntryTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit) values
 (919011,'919011',-1,919500,'项目','项目','SSXMGL','',919011,'全部项目',-140,'','','',''),
 (919012,'919012',-1,919500,'任务','任务','SSXMRWDY','',919012,'全部任务',-140,'','','',''),
 (919013,'919013',-1,919500,'员工','员工','bszhiyuan','',919013,'全部员工',-140,'','','',''),
 (919014,'919014',-1,919500,'客户','客户','bscust','',919014,'全部客户',-140,'','','',''),
 (919015,'919015',-1,919500,'仓库','仓库','bsstore','',919015,'全部仓库',-140,'','','',''),
 (919016,'919016',-7,919500,'库存选择','库存选择','BPInStoreEntry','',0,'',0,'','','',''),
 (10120,'10120',-4,919500,'任务分配','任务分配','SSXMRWFP','SSXMRWFPEntry',0,'',0,'','','CalsaVan.ProjectManage.dll','CalsaVan.ProjectManage.BillTrans'),
 (10121,'10121',-4,919500,'工作日志','工作日志','SSGZRZ','SSGZRZEntry',0,'',0,'','','CalsaVan.ProjectManage.dll','CalsaVan.ProjectManage.BillTrans'),
 (10125,'10125',-6,919500,'项目文档','项目文档','SSWenDang','',0,'',-141,'','','CalsaVan.ProjectManage.dll','CalsaVan.ProjectManage.BaseTextTrans'),
 (10129,'10129',-6,919500,'项目费用','项目费用','SSJYLSXMFYD','',0,'',-141,'','','CalsaVan.ProjectManage.dll','CalsaVan.ProjectManage.BaseTextTrans'),
 (1001107,'1001107',-5,919500,'项目利润查询','项目利润查询','SSXMGL','',0,'',0,'TalveLio.dll','TalveLio.QueryTrans','',''),
 (10159,'10159',-4,919500,'面料入库','面料入库','BPInStore','BPInStoreEntry',0,'',0,'','','CalsaVan.RalveVik.dll','CalsaVan.RalveVik.BillTrans'),
 (10167,'10167',-4,919500,'其他入库','其他入库','BPInStore','BPInStoreEntry',0,'',0,'','','CalsaVan.RalveVik.dll','CalsaVan.RalveVik.BillTrans'),
 (10164,'10164',-4,919500,'复码入库','复码入库','BPInStore','BPInStoreEntry',0,'',0,'','','CalsaVan.RalveVik.dll','CalsaVan.RalveVik.BillTrans'),
 (10163,'10163',-4,919500,'面料出库','面料出库','BPOutStore','BPOutStoreEntry',0,'',0,'','','CalsaVan.RalveVik.dll','CalsaVan.RalveVik.BillTrans'),
 (10168,'10168',-4,919500,'盘点出库','盘点出库','BPOutStorePanDian','BPOutStorePanDianEntry',0,'',0,'','','CalsaVan.RalveVik.dll','CalsaVan.RalveVik.BillTrans'),
 (10166,'10166',-4,919500,'面料调拨','面料调拨','BPDiaoBoStore','BPDiaoBoStoreEntry',0,'',0,'','','CalsaVan.RalveVik.dll','CalsaVan.RalveVik.BillTrans'),
 (10183,'10183',-4,919500,'面料锁库','面料锁库','BPSuoKuStore','BPSuoKuStoreEntry',0,'',0,'','','CalsaVan.RalveVik.dll','CalsaVan.RalveVik.BillTrans'),
 (100011,'100011',-2,919500,'货柜','货柜','HuoGui','',0,'',-140,'','','ElneRio.dll','ElneRio.BaseEditTans'),
 (20025,'20025',-2,919500,'卷板','卷板','juanban','',0,'',-140,'','','ElneRio.dll','ElneRio.BaseEditTans'),
 (20042,'20042',-2,919500,'螺纹','螺纹','luowen','',0,'',-140,'','','ElneRio.dll','ElneRio.BaseEditTans'),
 (20043,'20043',-2,919500,'废钢','废钢','FeiGang','',0,'',-140,'','','ElneRio.dll','ElneRio.BaseEditTans'),
 (1010041,'1010041',-2,919500,'库存装船情况表','库存装船情况表','HuoGui','',0,'',-140,'','','',''),
 (1010051,'1010051',-2,919500,'装卸预报表','装卸预报表','HuoGui','',0,'',-140,'','','',''),
 (1010061,'1010061',-2,919500,'装卸月报表','装卸月报表','HuoGui','',0,'',-140,'','','',''),
 (1010071,'1010071',-2,919500,'散货每日明细表','散货每日明细表','HuoGui','',0,'',-140,'','','',''),
 (919001,'919001',-11,919500,'帮助','帮助','PelbeNorECKF','',0,'',0,'Pelbenor.PingTai.RaltaTro.dll','Pelbenor.PingTai.RaltaTro.TreeDGTabEvent','',''),
 (919002,'919002',-1,919500,'帮助主题','帮助主题','PelbeNorECKF','',919002,'全部主题',-140,'','','',''),
 (919003,'919003',-6,919500,'帮助内容','帮助内容','PelbeNorECKFCont','',0,'',-141,'','','',''),
 (919026,'919026',-1,919500,'样板(SSTrans_10)','样板10','bssubmessage','',-105,'辅助资料',-140,'SSTrans_10.dll','SSTrans_10.QueryTransaction','SSTrans_10.dll','SSTrans_10.EditTransaction'),
 (919030,'919030',-1,919500,'样板(CalsaVanTrans_1094)','样板1094','bssubmessage','',-105,'辅助资料',-140,'CalsaVanTrans_1094.dll','CalsaVanTrans_1094.QueryTransaction','CalsaVanTrans_1094.dll','CalsaVanTrans_1094.EditTransaction')
GO

-- fields: (FType, FPage, FIndex, MapName, HeadText, ColType, NeedSave, Visible, FReadOnly, SelItemCls, SelFieldName, SelParentID, DValue)
-- base data (tree grids), each with FID and FInDb (not saved) for its grid editor
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,NeedSave,Visible,FReadOnly,SelItemCls,SelFieldName,SelParentID,DValue) values
 (919011,0,1,'FNo','项目编号',1,1,1,0,'','',0,''),(919011,0,2,'FHName','项目名称',1,1,1,0,'','',0,''),
 (919011,0,3,'FHKHBH','客户',1,0,1,0,'919014','FNo',0,''),(919011,0,4,'FHKHBH_FHName','客户名称',1,0,1,1,'','FHName',0,''),
 (919011,0,5,'FHKHBH_FHKHBHID','客户ID',7,1,0,1,'','FID',0,'0'),
 (919011,0,6,'FHKSSJ','计划开始',6,1,1,0,'','',0,''),(919011,0,7,'FHJSSJ','计划结束',6,1,1,0,'','',0,''),
 (919011,0,8,'FHSJXDSJ','下达时间',6,1,1,0,'','',0,''),(919011,0,9,'FHSJZSTASJ','完成时间',6,1,1,0,'','',0,''),
 (919011,0,10,'FHYJGZL','预计工作量',2,1,1,0,'','',0,'0'),(919011,0,11,'FHYJGZLS','预计加班量',2,1,1,0,'','',0,'0'),
 (919012,0,1,'FNo','任务编号',1,1,1,0,'','',0,''),(919012,0,2,'FHName','任务名称',1,1,1,0,'','',0,''),
 (919013,0,1,'FNo','员工编号',1,1,1,0,'','',0,''),(919013,0,2,'FHName','员工名称',1,1,1,0,'','',0,''),
 (919013,0,3,'FHSX','时薪',2,1,1,0,'','',0,'0'),
 (919014,0,1,'FNo','客户编号',1,1,1,0,'','',0,''),(919014,0,2,'FHName','客户名称',1,1,1,0,'','',0,''),
 (919015,0,1,'FNo','仓库编号',1,1,1,0,'','',0,''),(919015,0,2,'FHName','仓库名称',1,1,1,0,'','',0,''),
 (919015,0,3,'FHBuMenID','分支机构',7,1,1,0,'','',0,'0'),
 (919002,0,1,'FNo','编号',1,1,1,0,'','',0,''),(919002,0,2,'FHName','主题',1,1,1,0,'','',0,'')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,NeedSave,Visible,FReadOnly,SelItemCls,SelFieldName,SelParentID,DValue,FEditType)
 select t.FID,0,90,'FParentID','分组',7,1,0,1,'','',0,'0',0 from BsTransaction t where t.FID in (919011,919012,919013,919014,919015,919002)
 union all select t.FID,0,91,'FID','内码',7,1,0,1,'','',0,'0',1 from BsTransaction t where t.FID in (919011,919012,919013,919014,919015,919002,100011,20025,20042,20043,1010041,1010051,1010061,1010071)
 union all select t.FID,0,92,'FInDb','保存标志',7,0,0,1,'','',0,'0',1 from BsTransaction t where t.FID in (919011,919012,919013,919014,919015,919002,100011,20025,20042,20043)
-- the two samples: the auxiliary-data grid (as -105)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,NeedSave,Visible,FReadOnly,SelItemCls,SelFieldName,SelParentID,DValue,FEditType)
 select t.FID,a.FPage,a.FIndex,a.MapName,a.HeadText,a.ColType,a.NeedSave,a.Visible,a.FReadOnly,a.SelItemCls,a.SelFieldName,a.SelParentID,a.DValue,a.FEditType
 from BsTemplate a, BsTransaction t where a.FType=-105 and t.FID in (919026,919030)
-- the stock pick of the issue-type bills (its query is the BsSQL row 919016)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,NeedSave,Visible,FReadOnly,SelItemCls,SelFieldName,SelParentID,DValue) values
 (919016,0,1,'FHNo','入库单号',1,0,1,1,'','',0,''),(919016,0,2,'FEGangHao','缸号',1,0,1,1,'','',0,''),
 (919016,0,3,'FEQty','数量',2,0,1,1,'','',0,''),(919016,0,4,'FEPrice','单价',2,0,1,1,'','',0,''),
 (919016,0,5,'FHSK','锁库',1,0,1,1,'','',0,''),(919016,0,6,'FESourBillID','入库单ID',7,0,0,1,'','',0,''),
 (919016,0,7,'FESourBillIndex','行号',7,0,0,1,'','',0,'')
insert into BsSQL(FID,FKey,FFieldName,FSQL) values(919016,'','','select a.FNo FHNo,b.FEGangHao,b.FEQty,b.FEPrice,case when b.FESuoKu=1 then ''已锁库'' else '''' end FHSK,b.FEID FESourBillID,b.FEIndex FESourBillIndex from BPInStore a,BPInStoreEntry b where a.FID=b.FEID and b.FEIsOutStore=0')
GO

-- 044: task allocation 10120, work log 10121, documents 10125, expenses with a source 10129
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,NeedSave,Visible,FReadOnly,SelItemCls,SelFieldName,SelParentID,DValue) values
 (10120,0,1,'FNo','单据编号',1,1,1,0,'','',0,''),(10120,0,2,'FHDate','日期',6,1,1,0,'','',0,'getdate'),
 (10120,0,3,'FHXMBH','项目编号',1,0,1,0,'919011','FNo',0,''),(10120,0,4,'FHXMBH_FHName','项目名称',1,0,1,1,'','FHName',0,''),
 (10120,0,5,'FHXMBH_FHXMBHID','项目ID',7,1,0,1,'','FID',0,'0'),
 (10120,0,6,'FHRWBH','父任务',1,0,1,0,'919012','FNo',0,''),(10120,0,7,'FHRWBH_FHName','父任务名称',1,0,1,1,'','FHName',0,''),
 (10120,0,8,'FHRWBH_FHRWBHID','父任务ID',7,1,0,1,'','FID',0,'0'),
 (10120,0,9,'FHJHKSSJ','计划开始',6,1,1,0,'','',0,''),(10120,0,10,'FHJHJSSJ','计划结束',6,1,1,0,'','',0,''),
 (10120,0,11,'FHJHGZL','计划工作量(小时)',2,1,1,0,'','',0,'0'),(10120,0,12,'FBiller','制单人',1,1,1,1,'','',0,'biller'),
 (10120,0,13,'FID','内码',7,1,0,1,'','',0,'0'),
 (10120,1,1,'FEFPRWBH','任务编号',1,0,1,0,'919012','FNo',0,''),(10120,1,2,'FEFPRWBH_FHName','任务名称',1,0,1,1,'','FHName',0,''),
 (10120,1,3,'FEFPRWBH_FEFPRWBHID','任务ID',7,1,0,1,'','FID',0,'0'),
 (10120,1,4,'FEKSSJ','开始时间',6,1,1,0,'','',0,''),(10120,1,5,'FEJSSJ','结束时间',6,1,1,0,'','',0,''),
 (10120,1,6,'FEJHGS','计划工时',2,1,1,0,'','',0,'0'),
 (10120,1,7,'FEZRR','负责人',1,0,1,0,'919013','FNo',0,''),(10120,1,8,'FEZRR_FHName','负责人名称',1,0,1,1,'','FHName',0,''),
 (10120,1,9,'FEZRR_FEZRRID','负责人ID',7,1,0,1,'','FID',0,'0'),
 (10120,1,10,'FELowLevel','末级',7,1,0,1,'','',0,'0'),
 (10120,1,11,'FEID','单据',7,1,0,1,'','',0,'0'),(10120,1,12,'FEIndex','行',7,1,0,1,'','',0,'0'),
 (10121,0,1,'FNo','单据编号',1,1,1,0,'','',0,''),(10121,0,2,'FHGZRQ','工作日期',6,1,1,0,'','',0,'getdate'),
 (10121,0,3,'FHUserID','员工ID',7,1,1,0,'','',0,'0'),(10121,0,4,'FBiller','制单人',1,1,1,1,'','',0,'biller'),
 (10121,0,5,'FID','内码',7,1,0,1,'','',0,'0'),
 (10121,1,1,'FEXMBH','项目编号',1,0,1,0,'919011','FNo',0,''),(10121,1,2,'FEXMBH_FHName','项目名称',1,0,1,1,'','FHName',0,''),
 (10121,1,3,'FEXMBH_FEXMBHID','项目ID',7,1,0,1,'','FID',0,'0'),
 (10121,1,4,'FERWBH','任务编号',1,0,1,0,'919012','FNo',0,''),(10121,1,5,'FERWBH_FHName','任务名称',1,0,1,1,'','FHName',0,''),
 (10121,1,6,'FERWBH_FERWBHID','任务ID',7,1,0,1,'','FID',0,'0'),
 (10121,1,7,'FEGZYS','工作用时',2,1,1,0,'','',0,'0'),(10121,1,8,'FEJBSJ','加班时间',2,1,1,0,'','',0,'0'),
 (10121,1,9,'FESX','时薪',2,1,1,0,'','',0,'0'),(10121,1,10,'FEAmount','金额',2,1,1,1,'','',0,'0'),
 (10121,1,11,'FEID','单据',7,1,0,1,'','',0,'0'),(10121,1,12,'FEIndex','行',7,1,0,1,'','',0,'0'),
 (10125,0,1,'FNo','文档编号',1,1,1,0,'','',0,''),(10125,0,2,'FHXZWJ','选择文件',12,0,1,0,'','',0,''),
 (10125,0,3,'FHWJLJ','文件路径',1,0,1,1,'','',0,''),(10125,0,4,'FHName','文件名',1,1,1,1,'','',0,''),
 (10125,0,5,'FHWJDX','文件大小',1,1,1,1,'','',0,''),(10125,0,6,'FBiller','制单人',1,1,1,1,'','',0,'biller'),
 (10125,0,7,'FID','内码',7,1,0,1,'','',0,'0'),
 (10129,0,1,'FNo','单据编号',1,1,1,0,'','',0,''),(10129,0,2,'FHDate','日期',6,1,1,0,'','',0,'getdate'),
 (10129,0,3,'FHXMBH','项目编号',1,0,1,0,'919011','FNo',0,''),(10129,0,4,'FHXMBH_FHName','项目名称',1,0,1,1,'','FHName',0,''),
 (10129,0,5,'FHXMBH_FHXMBHID','项目ID',7,1,0,1,'','FID',0,'0'),
 (10129,0,6,'FHFYLX','费用类型',3,0,1,0,'-105','FName',919510,''),(10129,0,7,'FHFYLX_FHFYLXID','费用类型ID',7,1,0,1,'','FID',0,'0'),
 (10129,0,8,'FHInQty','收入',2,1,1,0,'','',0,'0'),(10129,0,9,'FHOutQty','支出',2,1,1,0,'','',0,'0'),
 (10129,0,10,'FHSourNo','源单编号',1,1,1,0,'','',0,''),(10129,0,11,'FHSourID','源单ID',7,1,1,0,'','',0,'0'),
 (10129,0,12,'FHSourEntryIndex','源单行号',7,1,1,0,'','',0,'0'),
 (10129,0,13,'FHSourTypeName_FHSourTypeID','源单模板',7,1,1,0,'','FID',0,'0'),
 (10129,0,14,'FBiller','制单人',1,1,1,1,'','',0,'biller'),(10129,0,15,'FID','内码',7,1,0,1,'','',0,'0'),
-- 039: the project profit query (the grid of its quick find on 项目编号)
 (1001107,0,1,'FHXMBH','项目编号',1,0,1,1,'','',0,''),(1001107,0,2,'FHXMMC','项目名称',1,0,1,1,'','',0,''),
 (1001107,0,3,'FHKHMC','客户',1,0,1,1,'','',0,''),(1001107,0,4,'FHKSSJ','开始',6,0,1,1,'','',0,''),
 (1001107,0,5,'FHJSSJ','结束',6,0,1,1,'','',0,''),(1001107,0,6,'FHSRZE','收入总额',2,0,1,1,'','',0,''),
 (1001107,0,7,'FHCBF','成本费',2,0,1,1,'','',0,''),(1001107,0,8,'FHCLF','材料费',2,0,1,1,'','',0,''),
 (1001107,0,9,'FHGZ','工资',2,0,1,1,'','',0,''),(1001107,0,10,'FHZGZSJ','总工时',2,0,1,1,'','',0,''),
 (1001107,0,11,'FHXMZFY','项目总费用',2,0,1,1,'','',0,''),(1001107,0,12,'FHXMSYKS','项目盈亏',2,0,1,1,'','',0,'')
-- the report's own list (Refresh, 过滤): the projects with the figures its quick find gives (the same sums of
-- the expense lines and the work logs, per project)
insert into BsSQL(FID,FKey,FFieldName,FSQL) values(1001107,'','','select * from (select a.FNo FHXMBH,a.FHName FHXMMC,b.FHName FHKHMC,a.FHKSSJ,a.FHJSSJ,
 isnull(c.FHSRZE,0) FHSRZE,isnull(c.FHCBF,0) FHCBF,isnull(c.FHCLF,0) FHCLF,isnull(d.FHZGZSJ,0) FHZGZSJ,isnull(d.FHGZ,0) FHGZ,
 isnull(c.FHXMZFY,0)+isnull(d.FHGZ,0) FHXMZFY,isnull(c.FHSRZE,0)-isnull(c.FHXMZFY,0)-isnull(d.FHGZ,0) FHXMSYKS,a.FID
 from SSXMGL a left join bscust b on a.FHKHBHID=b.FID
 left join (select FHXMBHID,sum(FHInQty) FHSRZE,sum(FHOutQty) FHXMZFY,sum(case when FHFYLXID=1000003 then 0 else FHOutQty end) FHCBF,
  sum(case when FHFYLXID=1000003 then FHOutQty else 0 end) FHCLF from SSJYLSXMFYD group by FHXMBHID) c on c.FHXMBHID=a.FID
 left join (select FEXMBHID,sum(FEGZYS+FEJBSJ) FHZGZSJ,sum(FEAmount) FHGZ from SSGZRZEntry group by FEXMBHID) d on d.FEXMBHID=a.FID) t where 1=1')
-- its filter (过滤): the fields a condition can name, each with its column in that query
insert into BsSQL(FID,FKey,FFieldName,FSQL) values(1001107,'','FHXMBH','t.FHXMBH'),(1001107,'','FHXMMC','t.FHXMMC'),(1001107,'','FHKHMC','t.FHKHMC'),
 (1001107,'','FHKSSJ','t.FHKSSJ'),(1001107,'','FHJSSJ','t.FHJSSJ'),(1001107,'','FHSRZE','t.FHSRZE'),(1001107,'','FHCBF','t.FHCBF'),(1001107,'','FHCLF','t.FHCLF'),
 (1001107,'','FHGZ','t.FHGZ'),(1001107,'','FHZGZSJ','t.FHZGZSJ'),(1001107,'','FHXMZFY','t.FHXMZFY'),(1001107,'','FHXMSYKS','t.FHXMSYKS')
update BsTemplate set FIsSum=2 where (FType=10120 and MapName='FEJHGS') or (FType=10121 and MapName in ('FEGZYS','FEJBSJ','FEAmount'))
GO

-- 045: receipts 10159/10167 (lengths of the pieces, totals; FEQty = the pieces' sum by field action), 10164 re-measured
-- receipt lines of picked stock lines, issues 10163, stock-count issues 10168, transfers 10166 (the
-- receipt it rebuilds is FHFInStorBillID), locks 10183; the store by branch (UserStoreManage).
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,NeedSave,Visible,FReadOnly,SelItemCls,SelFieldName,SelParentID,DValue)
 select t.FID,0,h.FIndex,h.MapName,h.HeadText,h.ColType,h.NeedSave,h.Visible,h.FReadOnly,h.SelItemCls,h.SelFieldName,0,h.DValue
 from BsTransaction t, (select 1 FIndex,'FNo' MapName,'单据编号' HeadText,1 ColType,1 NeedSave,1 Visible,0 FReadOnly,'' SelItemCls,'' SelFieldName,'' DValue
  union all select 2,'FHDate','日期',6,1,1,0,'','','getdate' union all select 3,'FHStNo','仓库',1,0,1,0,'919015','FNo',''
  union all select 4,'FHStNo_FHName','仓库名称',1,0,1,1,'','FHName','' union all select 5,'FHStNo_FHStNoID','仓库ID',7,1,0,1,'','FID','0'
  union all select 20,'FBiller','制单人',1,1,1,1,'','','biller' union all select 21,'FID','内码',7,1,0,1,'','','0') h
 where t.FID in (10159,10167,10164,10163,10168,10166,10183)
-- the pieces 码1..码5 are saved: a saved field keeps its value in the column after the first _ of its
-- MapName (FEQtyEx_FEQtyEx_1: FEQtyEx_1), and 045 sums every line column named FEQtyEx_
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,NeedSave,Visible,FReadOnly,SelItemCls,SelFieldName,SelParentID,DValue)
 select t.FID,h.FPage,h.FIndex,h.MapName,h.HeadText,h.ColType,h.NeedSave,h.Visible,h.FReadOnly,'',h.SelFieldName,0,'0'
 from BsTransaction t, (select 0 FPage,10 FIndex,'FHQty' MapName,'条数' HeadText,2 ColType,1 NeedSave,1 Visible,1 FReadOnly,'' SelFieldName
  union all select 0,11,'FHAmount','金额',2,1,1,1,'' union all select 0,12,'FHInType','入库类型',7,1,0,1,''
  union all select 1,20,'FEQtyEx_FEQtyEx_1','码1',2,1,1,0,'FEQtyEx_1' union all select 1,21,'FEQtyEx_FEQtyEx_2','码2',2,1,1,0,'FEQtyEx_2'
  union all select 1,22,'FEQtyEx_FEQtyEx_3','码3',2,1,1,0,'FEQtyEx_3' union all select 1,23,'FEQtyEx_FEQtyEx_4','码4',2,1,1,0,'FEQtyEx_4'
  union all select 1,24,'FEQtyEx_FEQtyEx_5','码5',2,1,1,0,'FEQtyEx_5' union all select 1,25,'FERowQty','数量',2,1,1,1,''
  union all select 1,26,'FERowTiaoShu','条数',7,1,1,1,'' union all select 1,28,'FEAmount','金额',2,1,1,1,''
  union all select 1,40,'FEID','单据',7,1,0,1,'' union all select 1,41,'FEIndex','行',7,1,0,1,'') h
 where t.FID in (10159,10167,10164)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,NeedSave,Visible,FReadOnly,SelItemCls,SelFieldName,SelParentID,DValue)
 select t.FID,1,h.FIndex,h.MapName,h.HeadText,h.ColType,1,h.Visible,h.FReadOnly,'','',0,h.DValue
 from BsTransaction t, (select 1 FIndex,'FEGangHao' MapName,'缸号' HeadText,1 ColType,1 Visible,0 FReadOnly,'' DValue
  union all select 2,'FEFuKuan','幅宽',1,1,0,'' union all select 27,'FEPrice','单价',2,1,0,'0' union all select 29,'FEQty','入库数量',2,0,1,'0'
  union all select 30,'FEItemNoID','品名ID',7,0,1,'0' union all select 31,'FEColorID','颜色ID',7,0,1,'0' union all select 32,'FEHuaHaoNoID','花号ID',7,0,1,'0') h
 where t.FID in (10159,10167)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,NeedSave,Visible,FReadOnly,SelItemCls,SelFieldName,SelParentID,DValue)
 select t.FID,1,h.FIndex,h.MapName,h.HeadText,h.ColType,1,h.Visible,h.FReadOnly,h.SelItemCls,h.SelFieldName,0,h.DValue
 from BsTransaction t, (select 1 FIndex,'FEKCXZ' MapName,'库存选择' HeadText,1 ColType,1 Visible,0 FReadOnly,'919016' SelItemCls,'FEGangHao' SelFieldName,'' DValue
  union all select 2,'FEKCXZ_FESourBillID','入库单ID',7,1,1,'','FESourBillID','0' union all select 3,'FEKCXZ_FESourBillIndex','入库行号',7,1,1,'','FESourBillIndex','0'
  union all select 4,'FEKCXZ_FEQty','库存数量',2,1,1,'','FEQty','0' union all select 5,'FEKCXZ_FEPrice','单价',2,1,0,'','FEPrice','0') h
 where t.FID in (10164,10163,10168,10166,10183)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,NeedSave,Visible,FReadOnly,SelItemCls,SelFieldName,SelParentID,DValue) values
 (10163,1,40,'FEID','单据',7,1,0,1,'','',0,'0'),(10163,1,41,'FEIndex','行',7,1,0,1,'','',0,'0'),
 (10168,1,40,'FEID','单据',7,1,0,1,'','',0,'0'),(10168,1,41,'FEIndex','行',7,1,0,1,'','',0,'0'),
 (10166,1,40,'FEID','单据',7,1,0,1,'','',0,'0'),(10166,1,41,'FEIndex','行',7,1,0,1,'','',0,'0'),
 (10183,1,40,'FEID','单据',7,1,0,1,'','',0,'0'),(10183,1,41,'FEIndex','行',7,1,0,1,'','',0,'0'),
 (10166,0,6,'FHStNoIn','调入仓库',1,0,1,0,'919015','FNo',0,''),(10166,0,7,'FHStNoIn_FHName','调入仓库名称',1,0,1,1,'','FHName',0,''),
 (10166,0,8,'FHStNoIn_FHStNoInID','调入仓库ID',7,1,0,1,'','FID',0,'0'),(10166,0,9,'FHFInStorBillID','入库单ID',7,1,1,1,'','',0,'')
update BsTemplate set FIsSum=2 where FType in (10159,10167,10164,10163,10168,10166,10183) and MapName in ('FERowQty','FERowTiaoShu','FEAmount','FEKCXZ_FEQty')
update BsTemplate set FAction='FEQty,FEQtyEx_FEQtyEx_1,+,FEQtyEx_FEQtyEx_2|FEQty,FEQty,+,FEQtyEx_FEQtyEx_3|FEQty,FEQty,+,FEQtyEx_FEQtyEx_4|FEQty,FEQty,+,FEQtyEx_FEQtyEx_5'
 where FType in (10159,10167) and MapName like 'FEQtyEx%'
-- the stock pick is the pick list 919016 (a typed dye lot is not looked up)
update BsTemplate set FHProperty='FHSelbillFromRpt^919016' where MapName='FEKCXZ'
insert into SysItem(FID,FNo,FParentID,FHeadText,FHValue,FHRealValue,FBillID,FHKey,FHName,FHRemark)
 select t.FID-10159+919530,'UserStoreManage',2,'仓库按分支机构','1','1',t.FID,'UserStoreManage','仓库按分支机构','1 新单默认本分支机构的第一个仓库'
 from BsTransaction t where t.FID in (10159,10163,10167,10168,10183)
GO

-- 047: grid editors with Excel import (import templates -<id>: Excel title = HeadText), the four
-- report screens the main-screen messages open (lists of the containers), the main-screen class.
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,NeedSave,Visible,FReadOnly,SelItemCls,SelFieldName,SelParentID,DValue) values
 (100011,0,1,'FHNO','识别码',1,1,1,0,'','',0,''),(100011,0,2,'FHRuStatus','入库状态',3,0,1,0,'-105','FNo',919513,''),
 (100011,0,3,'FHRuStatus_FName','状态名称',1,0,1,1,'','FName',0,''),(100011,0,4,'FHRuStatus_FHRuStatusID','状态ID',7,1,0,1,'','FID',0,'0'),
 (100011,0,5,'FHXiuRen','修改人',1,1,1,1,'','',0,''),(100011,0,6,'FHXiuDate','修改日期',1,1,1,1,'','',0,''),
 (100011,0,7,'FBiller','制单人',1,1,1,1,'','',0,'biller'),
 (20025,0,1,'FJuanHao','卷号',1,1,1,0,'','',0,''),(20025,0,2,'FCustNo','客户编号',1,0,1,0,'919014','FNo',0,''),
 (20025,0,3,'FCustNo_FCustName','客户',1,0,1,1,'','FHName',0,''),(20025,0,4,'FCustNo_FCustID','客户ID',7,1,0,1,'','FID',0,'0'),
 (20025,0,5,'FYunShun','运输方式',3,0,1,0,'-105','FName',919511,''),(20025,0,6,'FYunShun_FYSName','运输',1,0,0,1,'','FName',0,''),
 (20025,0,7,'FYunShun_FYSID','运输ID',7,1,0,1,'','FID',0,'0'),(20025,0,8,'FMaoYi','贸易方式',3,0,1,0,'-105','FName',919512,''),
 (20025,0,9,'FMaoYi_FYSName','贸易',1,0,0,1,'','FName',0,''),(20025,0,10,'FMaoYi_FMYID','贸易ID',7,1,0,1,'','FID',0,'0'),
 (20025,0,11,'FBiller','制单人',1,1,1,1,'','',0,'biller'),
 (20042,0,1,'FJuanHao','扎号',1,1,1,0,'','',0,''),(20042,0,2,'FCustNo','客户编号',1,0,1,0,'919014','FNo',0,''),
 (20042,0,3,'FCustNo_FCustName','客户',1,0,1,1,'','FHName',0,''),(20042,0,4,'FCustNo_FCustID','客户ID',7,1,0,1,'','FID',0,'0'),
 (20042,0,5,'FShouHuoNo','收货人编号',1,0,1,0,'919014','FNo',0,''),(20042,0,6,'FShouHuoNo_FShouHuoName','收货人',1,0,1,1,'','FHName',0,''),
 (20042,0,7,'FShouHuoNo_FShouHuoID','收货人ID',7,1,0,1,'','FID',0,'0'),
 (20042,0,8,'FYunShun','运输方式',3,0,1,0,'-105','FName',919511,''),(20042,0,9,'FYunShun_FYSName','运输',1,0,0,1,'','FName',0,''),
 (20042,0,10,'FYunShun_FYSID','运输ID',7,1,0,1,'','FID',0,'0'),(20042,0,11,'FMaoYi','贸易方式',3,0,1,0,'-105','FName',919512,''),
 (20042,0,12,'FMaoYi_FMYName','贸易',1,0,0,1,'','FName',0,''),(20042,0,13,'FMaoYi_FMYID','贸易ID',7,1,0,1,'','FID',0,'0'),
 (20042,0,14,'FBiller','制单人',1,1,1,1,'','',0,'biller'),
 (20043,0,1,'FNo','编号',1,1,1,0,'','',0,''),(20043,0,2,'FHName','品名',1,1,1,0,'','',0,''),
 (20043,0,3,'FHQty','重量',2,1,1,0,'','',0,'0'),(20043,0,4,'FBiller','制单人',1,1,1,1,'','',0,'biller'),
 (-100011,0,1,'FHNO','识别码',1,1,1,0,'','',0,''),(-100011,0,2,'FHRuStatus_FName','入库状态',1,1,1,0,'','',0,''),
 (-20025,0,1,'FJuanHao','卷号',1,1,1,0,'','',0,''),(-20025,0,2,'FCustNo_FCustName','客户',1,1,1,0,'','',0,''),
 (-20042,0,1,'FJuanHao','扎号',1,1,1,0,'','',0,''),(-20042,0,2,'FCustNo_FCustName','客户',1,1,1,0,'','',0,''),
 (-20042,0,3,'FShouHuoNo_FShouHuoName','收货人',1,1,1,0,'','',0,''),
 (-20043,0,1,'FNo','编号',1,1,1,0,'','',0,''),(-20043,0,2,'FHName','品名',1,1,1,0,'','',0,''),(-20043,0,3,'FHQty','重量',2,1,1,0,'','',0,'')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,NeedSave,Visible,FReadOnly,SelItemCls,SelFieldName,SelParentID,DValue)
 select t.FID,a.FPage,a.FIndex,a.MapName,a.HeadText,a.ColType,a.NeedSave,a.Visible,1,a.SelItemCls,a.SelFieldName,a.SelParentID,a.DValue
 from BsTemplate a, BsTransaction t where a.FType=100011 and a.MapName not in ('FID','FInDb') and t.FID in (1010041,1010051,1010061,1010071)
insert into BsSystemProfile(FKey,FValue,FRemark) values('MainFormTransName','ElneRio.dll','主界面插件程序集')
insert into BsSystemProfile(FKey,FValue,FRemark) values('MainFormTransClass','ElneRio.MainFormTrans','主界面插件类')
GO

-- 018: the help form: the entries (tree grid 919002) on top, a tab with the RTF pane (card 919003)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,NeedSave,Visible,FReadOnly,SelItemCls,SelFieldName,SelParentID,DValue) values
 (919001,0,1,'FNo','帮助主题',1,0,1,1,'919002','FNo',0,''),(919001,1,1,'FID','帮助内容',2,0,1,1,'919003','',0,''),
 (919003,0,1,'FID','内码',7,1,0,1,'','',0,'0')
-- hidden fields stay hidden in the editors; head layout of the bills and cards: three fields a row
update BsTemplate set FVisibleEdit=Visible where FType in (select FID from BsTransaction where FParentID=919500)
update BsTemplate set FDec=2 where ColType=2 and FType in (select FID from BsTransaction where FParentID=919500)
update BsTemplate set CtlWidth=130,CtlHeight=21,CtlTop=8+((FIndex-1)/3)*30,CtlLeft=85+((FIndex-1)%3)*230,
  LabelTop=11+((FIndex-1)/3)*30,LabelLeft=8+((FIndex-1)%3)*230,LabelWidth=75,LabelHeight=16
 where FPage=0 and FType in (10120,10121,10125,10129,10159,10167,10164,10163,10168,10166,10183,919003)
GO

-- lists of the drop-downs (bssubmessage; 1000003, 112, 124, 125 are the ids the code names)
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) values
 (919510,'919510','费用类型',-105,0,1),(919511,'919511','运输方式',-105,0,1),(919512,'919512','贸易方式',-105,0,1),(919513,'919513','入库状态',-105,0,1)
insert into bssubmessage(FID,FNo,FName,FParentID) values
 (1000003,'01','材料费',919510),(919520,'02','人工费',919510),(919521,'03','差旅费',919510),
 (112,'01','船运',919511),(919522,'02','汽运',919511),(124,'01','外贸',919512),(125,'02','内贸',919512),
 (919523,'01','已入库',919513),(919524,'02','未入库',919513)
-- tree groups of the base-data forms
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) values
 (919111,'01','项目',919011,0,1),(919112,'01','任务',919012,0,1),(919113,'01','员工',919013,0,1),
 (919114,'01','客户',919014,0,1),(919115,'01','仓库',919015,0,1),(919102,'01','帮助主题',919002,0,1)

-- menus under 业务: groups, then one leaf a form (sysmanu.FTypeID), 047's reports through its class
insert into tgroup(FID,FNo,FName,FType,FParentID) select 100,'10','业务',-100,0 where not exists(select * from tgroup where FID=100)
insert into tgroup(FID,FNo,FName,FType,FParentID) values
 (919100,'9191','项目管理',-100,100),(919101,'9192','面料仓库',-100,100),(919103,'9193','港口单证',-100,100),
 (919104,'9194','帮助中心',-100,100),(919105,'9195','模板样例',-100,100)
-- one leaf a form: i = its tgroup id - 919200, FNo, parent group, template
select * into #Menu919 from (
  select 1 i,'919101' FNo,919100 P,919011 T union all select 2,'919102',919100,919012 union all select 3,'919103',919100,919013
  union all select 4,'919104',919100,919014 union all select 5,'919105',919100,10120 union all select 6,'919106',919100,10121
  union all select 7,'919107',919100,10125 union all select 8,'919108',919100,10129 union all select 9,'919109',919100,1001107
  union all select 11,'919201',919101,919015 union all select 12,'919202',919101,10159 union all select 13,'919203',919101,10167
  union all select 14,'919204',919101,10164 union all select 15,'919205',919101,10163 union all select 16,'919206',919101,10168
  union all select 17,'919207',919101,10166 union all select 18,'919208',919101,10183
  union all select 21,'919301',919103,100011 union all select 22,'919302',919103,20025 union all select 23,'919303',919103,20042
  union all select 24,'919304',919103,20043 union all select 25,'919305',919103,1010041 union all select 26,'919306',919103,1010051
  union all select 27,'919307',919103,1010061 union all select 28,'919308',919103,1010071
  union all select 31,'919401',919104,919001 union all select 32,'919402',919104,919002
  union all select 41,'919501',919105,919026 union all select 42,'919502',919105,919030) m
insert into tgroup(FID,FNo,FName,FType,FParentID)
 select 919200+m.i,m.FNo,t.FDescription,-100,m.P from BsTransaction t, #Menu919 m where t.FID=m.T
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex,FHTransName,FHTransType,FHKey)
 select g.FID,g.FNo,g.FID,case when t.FID between 1010041 and 1010071 then 0 else t.FID end,g.FID-919200,
  case when t.FID between 1010041 and 1010071 then 'ElneRio.dll' else '' end,
  case when t.FID between 1010041 and 1010071 then 'ElneRio.MainManuClick' else '' end,
  case when t.FID between 1010041 and 1010071 then convert(varchar(20),t.FID) else '' end
 from #Menu919 m, tgroup g, BsTransaction t where g.FID=919200+m.i and t.FID=m.T
insert into bsrightlist(FID,FName,FGroupID,FParentID)
 select convert(varchar(20),t.FID)+'_001',t.FDescription+'查看',0,g.FID from #Menu919 m, tgroup g, BsTransaction t where g.FID=919200+m.i and t.FID=m.T
GO

-- sample records: two customers, staff, a store of the head office (branch 0), two projects with
-- two tasks allocated, a day's log, expenses, a receipt of fabric, a help entry, a message for 047
insert into bscust(FID,FNo,FHName,FParentID) values(919201,'C01','华东船务',919114),(919202,'C02','宏远钢铁',919114)
insert into bszhiyuan(FID,FNo,FHName,FHSX,FParentID) values(919211,'E01','张工',50,919113),(919212,'E02','李工',40,919113)
insert into bsstore(FID,FNo,FHName,FHBuMenID,FParentID) values(919221,'K01','总部仓',0,919115)
insert into SSXMGL(FID,FNo,FHName,FHKHBHID,FHKSSJ,FHJSSJ,FHYJGZL,FParentID) values
 (1,'P001','码头扩建',919201,'2026-01-05','2026-03-31',120,919111),(2,'P002','仓储系统',919202,'2026-02-01','2026-06-30',80,919111)
insert into SSXMRWDY(FID,FNo,FHName,FParentID) values(1,'T01','设计',919112),(2,'T02','施工',919112),(3,'T03','验收',919112)
insert into SSXMRWFP(FID,FNo,FHDate,FHXMBHID,FHRWBHID,FHJHKSSJ,FHJHJSSJ,FHJHGZL,FBiller) values(1,'RWFP001','2026-01-05',1,0,'2026-01-05','2026-03-31',120,'Admin')
insert into SSXMRWFPEntry(FEID,FEIndex,FEFPRWBHID,FEKSSJ,FEJSSJ,FEJHGS,FEZRRID,FELowLevel) values
 (1,1,1,'2026-01-05','2026-01-31',40,919211,1),(1,2,2,'2026-02-01','2026-03-31',80,919212,1)
insert into SSJYLSXMFYD(FID,FNo,FHDate,FHXMBHID,FHFYLXID,FHInQty,FHOutQty,FBiller) values
 (1,'FY001','2026-01-20',1,1000003,0,3000,'Admin'),(2,'FY002','2026-02-20',1,919520,20000,1500,'Admin')
insert into BPInStore(FID,FNo,FHDate,FHStNoID,FHQty,FHAmount,FBiller) values(1,'RK001','2026-01-10',919221,2,330,'Admin')
insert into BPInStoreEntry(FEID,FEIndex,FEGangHao,FEFuKuan,FEQtyEx_1,FEQtyEx_2,FERowQty,FERowTiaoShu,FEQty,FEPrice,FEAmount) values
 (1,1,'G001','150',30,25,55,2,55,3,165),(1,2,'G002','150',30,25,55,2,55,3,165)
insert into PelbeNorECKF(FID,FNo,FHName,FParentID) values(1,'001','入门',919102),(2,'002','项目',919102)
insert into PelbeNorECKFCont(FID,FNo,FHFile) values(1,'1','{\rtf1\ansi \u22312?\u24038?\u20391?\u-28663?\u25321?\u19968?\u20010?\u20027?\u-26472?\u-244?\u28857?\u20987?\u8220?\u32534?\u-28783?\u20869?\u23481?\u8221?\u20462?\u25913?\u23427?\u30340?\u-29708?\u26126?\u12290?\par}')
insert into PelbeNorECKFCont(FID,FNo,FHFile) values(2,'2','{\rtf1\ansi \u-26503?\u30446?\u31649?\u29702?\u-230?\u-26503?\u30446?\u12289?\u20219?\u21153?\u12289?\u20219?\u21153?\u20998?\u-28339?\u12289?\u24037?\u20316?\u26085?\u24535?\u12289?\u-26503?\u30446?\u-29383?\u29992?\u21644?\u25991?\u26723?\u12290?\par}')
insert into BsMsg(FNo,FHMsg,FHAccManID,FBiller) values('1','新上传装卸预报表，请查看',0,'Admin')
GO
