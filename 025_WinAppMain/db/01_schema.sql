-- Platform schema of the program (SQL Server 2000 style T-SQL), run in name order on a new
-- database: 01_schema.sql, 02_functions.sql, 03_seed.sql. Batches are split at GO lines.
-- Business tables of the modules are made by the form designer (006) at run time, or added by
-- the module that uses them. Columns the code compares without a null check are NOT NULL
-- with a default. Column names keep the case the code uses for DataRow/Hashtable keys.

-- users, roles, rights, sessions, log
create table bsuser (FID int not null primary key, FNo varchar(50) not null default(''), FName varchar(100) not null default(''),
  FPWD varchar(100) not null default(''), FNumber varchar(50) not null default(''), FParentID int not null default(0),
  FHJiaoSeID int not null default(0), FHZDNoID int not null default(0), FHEmpNoID int not null default(0), FHBranchID int not null default(0),
  FDeleted int not null default(-150), FBiller varchar(50) not null default(''), FHCDate datetime not null default(getdate()),
  FHName varchar(100) not null default(''), FHNamePingYin varchar(100) not null default(''))
create table bsjiaose (FID int not null primary key, FNo varchar(50) not null default(''), FName varchar(100) not null default(''),
  FParentID int not null default(0), FDeleted int not null default(-150), FBiller varchar(50) not null default(''),
  FHCDate datetime not null default(getdate()), FHNamePingYin varchar(100) not null default(''))
-- no key on FID: 006 ManuEditTrans/PubMod.SetRightList insert a lookup template's rights under every
-- menu whose form uses it, once per lookup field (CheckRight reads the first row)
create table bsrightlist (FID varchar(100) not null, FName varchar(100) not null default(''), FGroupID int not null default(0),
  FParentID int not null default(0), FVisible int not null default(1))
-- same columns in the same order: both are read together with union of select *
create table bsrightgrant (FUserID varchar(50) not null default(''), FRightID varchar(100) not null default(''))
create table bsrightgrantjiaose (FUserID varchar(50) not null default(''), FRightID varchar(100) not null default(''))
create table BsDataRight (FID int not null default(0), FHTempID int not null default(0), FHUserID int not null default(0),
  FHMapName varchar(100) not null default(''), FHViewRight int not null default(0), FHEditRight int not null default(0))
create table BsDataRightJiaoSe (FID int not null default(0), FHTempID int not null default(0), FHUserID int not null default(0),
  FHMapName varchar(100) not null default(''), FHViewRight int not null default(0), FHEditRight int not null default(0))
create table BsDataRightrow (FID int not null default(0), FHTempID int not null default(0), FHUserID int not null default(0),
  FHMapName varchar(100) not null default(''), FHValue varchar(100) not null default(''), FHViewRight int not null default(0),
  FHEditRight int not null default(0))
create table BsDataRightrowJiaoSe (FID int not null default(0), FHTempID int not null default(0), FHUserID int not null default(0),
  FHMapName varchar(100) not null default(''), FHValue varchar(100) not null default(''), FHViewRight int not null default(0),
  FHEditRight int not null default(0))
-- online sessions: one row per login (g_ZhanDianID = FID), FHCDate is the heartbeat
create table bsdenglu (FID int identity(1,1) primary key, FHUserID int not null default(0), FHUserName varchar(100) not null default(''),
  FHComputer varchar(100) not null default(''), FHCDate datetime not null default(getdate()))
create table BsLog (FID int identity(1,1) primary key, FRithtID varchar(100) not null default(''), FUserName varchar(100) not null default(''),
  FText varchar(2000) not null default(''), FCDate datetime not null default(getdate()))

-- settings and id counters
create table BsSystemProfile (FKey varchar(100) not null default(''), FValue varchar(4000) not null default(''),
  FRemark varchar(500) not null default(''))
create table SysItem (FID int not null default(0), FNo varchar(50) not null default(''), FBiller varchar(50) not null default(''),
  FParentID int not null default(0), FHCDate datetime not null default(getdate()), FHeadText varchar(100) not null default(''),
  FHValue varchar(500) not null default(''), FHRemark varchar(500) not null default(''), FHRealValue varchar(500) not null default(''),
  FHColTypeID int not null default(0), FHListValue varchar(500) not null default(''), FBillID int not null default(0),
  FHKey varchar(100) not null default(''), FDeleted int not null default(-150), FHNamePingYin varchar(100) not null default(''),
  FHName varchar(100) not null default(''), FHQTKJ int not null default(0), FHAffectType varchar(20) not null default(''))
create table SysItemBase (FID int not null default(0), FNo varchar(50) not null default(''), FBiller varchar(50) not null default(''),
  FParentID int not null default(0), FHCDate datetime not null default(getdate()), FHeadText varchar(100) not null default(''),
  FHValue varchar(500) not null default(''), FHRemark varchar(500) not null default(''), FHRealValue varchar(500) not null default(''),
  FHColTypeID int not null default(0), FHListValue varchar(500) not null default(''), FBillID int not null default(0),
  FHKey varchar(100) not null default(''), FDeleted int not null default(-150), FHNamePingYin varchar(100) not null default(''),
  FHName varchar(100) not null default(''), FHQTKJ int not null default(0), FHAffectType varchar(20) not null default(''))
create table BsMaxID (FTable varchar(100) not null primary key, FID int not null default(0))

-- menus (tgroup FType -100), tree groups of every kind, menu items, favourites, toolbars, lists
create table tgroup (FID int not null primary key, FNo varchar(50) not null default(''), FName varchar(100) not null default(''),
  FType int not null default(0), FParentID int not null default(0), FVisible int not null default(1), FHBranchID int not null default(0))
create table sysmanu (FID int not null primary key, FNo varchar(50) not null default(''), FParentID int not null default(0),
  FTypeID int not null default(0), FVisible int not null default(1), FHIndex int not null default(0),
  FHTransName varchar(200) not null default(''), FHTransType varchar(200) not null default(''), FHKey varchar(100) not null default(''),
  FHStringFormat varchar(500) not null default(''), FHUserID varchar(50) not null default(''), FHPWD varchar(50) not null default(''),
  FHShowEdit int not null default(0), FBiller varchar(50) not null default(''))
create table PelbeNorUseMenu (FID int identity(1,1) primary key, FHUserID int not null default(0), FHMenuID int not null default(0),
  FHIndex int not null default(0))
create table bsbutton (FID int not null primary key, FHType int not null default(0), FHIndex int not null default(0),
  FHKey varchar(50) not null default(''), FHName varchar(50) not null default(''), FHItemType int not null default(1),
  FHImageKey varchar(100) not null default(''), FHVisible int not null default(1), FHInQuery int not null default(1),
  FHInEdit int not null default(1), FHBeforeSQL varchar(4000) not null default(''), FHAfterSql varchar(4000) not null default(''),
  FHFillData int not null default(0))
create table bssubmessage (FID int not null primary key, FNo varchar(50) not null default(''), FName varchar(100) not null default(''),
  FParentID int not null default(0), FType int not null default(0), FDeleted int not null default(-150), FTable varchar(100) not null default(''),
  FHBranchID int not null default(0), FBiller varchar(50) not null default(''), FHNamePingYin varchar(100) not null default(''))

-- form definitions: one BsTransaction row per form, one BsTemplate row per field
create table BsTransaction (FID int not null primary key, FNo varchar(50) not null default(''), FType int not null default(0),
  FParentID int not null default(0), FDescription varchar(100) not null default(''), FFormName varchar(100) not null default(''),
  FTable varchar(100) not null default(''), FHeadTable varchar(100) not null default(''), FEntryTable varchar(100) not null default(''),
  FGroupType int not null default(0), FTreeText varchar(100) not null default(''), FHBillTypeID int not null default(0),
  FTransPos varchar(200) not null default(''), FTransName varchar(200) not null default(''),
  FTransPosEdit varchar(200) not null default(''), FTransNameEdit varchar(200) not null default(''),
  FFormHeight int not null default(0), FFormWidth int not null default(0), FGBHeight int not null default(0), FGBWidth int not null default(0),
  FMutiCheck int not null default(0), FMutiCheckByOrder int not null default(0), FNeedUpdateQty int not null default(0),
  FUpdateStoreQty int not null default(0), FAutoClosed int not null default(0), FHDaoRuTempID int not null default(0),
  FHFilterTempID int not null default(0), FHToolWindowTempID int not null default(0), FHGroupTempID int not null default(0),
  FTaoDa varchar(200) not null default(''), FTaoDaQuery varchar(4000) not null default(''), FHConnIndex int not null default(0),
  FSQL varchar(4000) not null default(''), FBiller varchar(50) not null default(''))
create table BsTemplate (FID int identity(1,1) primary key, FType int not null default(0), FPage int not null default(0),
  FIndex int not null default(0), MapName varchar(100) not null default(''), HeadText varchar(100) not null default(''),
  ColType int not null default(1), Visible int not null default(1), FVisibleEdit int not null default(1), FReadOnly int not null default(0),
  DValue varchar(200) not null default(''), FDec int not null default(0), NeedSave int not null default(1),
  SelItemCls varchar(50) not null default(''), SelFieldName varchar(100) not null default(''), SelParentID int not null default(0),
  FEditType int not null default(0), FIsSum int not null default(0), FAction varchar(500) not null default(''), FNo varchar(50) not null default(''),
  FParentID int not null default(0), FMustInput int not null default(0), CtlTop int not null default(0), CtlLeft int not null default(0),
  CtlHeight int not null default(0), CtlWidth int not null default(0), LabelTop int not null default(0), LabelLeft int not null default(0),
  LabelHeight int not null default(0), LabelWidth int not null default(0), FMutiLine int not null default(0), FIsFilter int not null default(0),
  FDispName varchar(100) not null default(''), FGroupBoxName varchar(100) not null default(''), FUsedPinYin int not null default(0),
  FHFormat varchar(100) not null default(''), FHProperty varchar(500) not null default(''), FHGuanLian varchar(500) not null default(''))
create table bssql (FID int not null default(0), FKey varchar(100) not null default(''), FFieldName varchar(100) not null default(''),
  FSQL varchar(4000) not null default(''))
create table BsFilter (FID int not null default(0), MapName varchar(100) not null default(''), FRe varchar(100) not null default(''),
  FInside int not null default(0), FMustInput int not null default(0), SelItemCls varchar(50) not null default(''),
  SelFieldName varchar(100) not null default(''), SelParentID int not null default(0), FHeadText varchar(100) not null default(''),
  ColType int not null default(1))
create table BsRptProfile (FID int not null default(0), FHDataSource varchar(4000) not null default(''), FHField varchar(4000) not null default(''),
  FHSumType int not null default(0), FHRptType int not null default(0))
create table BsSelBills (FID int not null default(0), FBiller varchar(50) not null default(''), FParentID int not null default(0),
  FHSourType int not null default(0), FHDestType int not null default(0), FHSelected int not null default(0),
  FHSQLBefore varchar(4000) not null default(''), FHSQLAfter varchar(4000) not null default(''), FHDeleteSQL varchar(4000) not null default(''))
create table BsSelBillData (FID int not null default(0), FBiller varchar(50) not null default(''), FParentID int not null default(0),
  FHSourType int not null default(0), FHDestType int not null default(0), FHDestField varchar(100) not null default(''),
  FHSourText varchar(100) not null default(''), FHSourField varchar(100) not null default(''), FHSourColType int not null default(0),
  FSourSelItemCls varchar(50) not null default(''), FDestSelItemCls varchar(50) not null default(''), FHPage int not null default(0))
create table BsMutiCheck (FID int not null default(0), FBiller varchar(50) not null default(''), FParentID int not null default(0),
  FType int not null default(0), FMapName varchar(100) not null default(''), FNo varchar(50) not null default(''),
  FName varchar(100) not null default(''), FLevel int not null default(0))
create table BsFormu (FID int not null default(0), FBiller varchar(50) not null default(''), FParentID int not null default(0),
  FHTempID int not null default(0), FHMapName varchar(100) not null default(''), FHName varchar(100) not null default(''),
  FHNo varchar(50) not null default(''), FHValueField varchar(100) not null default(''), FHText varchar(1000) not null default(''),
  FHFormu varchar(2000) not null default(''), FHZXSX int not null default(0), FHXSZXGC varchar(2000) not null default(''))
create table BsFuJianGuanLi (FID int not null default(0), FHName varchar(300) not null default(''), FHDescription varchar(300) not null default(''),
  FHTempID int not null default(0), FHBillID int not null default(0), FHSize varchar(20) not null default(''),
  FHDate datetime not null default(getdate()), FHFile image null)
create table PTBaseFunction (FID int not null primary key, FNo varchar(50) not null default(''), FName varchar(100) not null default(''),
  FHFuncName varchar(100) not null default(''), FHRemark varchar(1000) not null default(''), FBiller varchar(50) not null default(''),
  FParentID int not null default(0), FHCDate datetime not null default(getdate()))
create table PTBaseFunctionExec (FID int not null primary key, FNo varchar(50) not null default(''), FBiller varchar(50) not null default(''),
  FParentID int not null default(0), FHTempID int not null default(0), FHFuncNoID int not null default(0), FHEventNoID int not null default(0),
  FHMapName varchar(100) not null default(''), FHCanShu varchar(1000) not null default(''), FHCanShu2 varchar(4000) not null default(''),
  FHCanShu3 varchar(1000) not null default(''), FHIndex int not null default(0))

-- saved filters and sort orders of the filter window, per user and template
create table FilterSettingProfile (FID int identity(1,1) primary key, FHeadText varchar(100) not null default(''), FHRe varchar(50) not null default(''),
  FHValue varchar(500) not null default(''), FHMapName varchar(100) not null default(''), FHColType int not null default(0),
  FHSelItemCls varchar(50) not null default(''), FHSelParentID int not null default(0), FHSelFieldName varchar(100) not null default(''),
  FHLuoJi varchar(20) not null default(''), FHKuoHao varchar(20) not null default(''), FHFanKuoHao varchar(20) not null default(''),
  FHUserID int not null default(0), FHTempID int not null default(0), FHType int not null default(0))
create table FilterSettingOrderProfile (FID int identity(1,1) primary key, FHeadText varchar(100) not null default(''),
  FHMapName varchar(100) not null default(''), FHColType int not null default(0), FHSelFieldName varchar(100) not null default(''),
  OrderDesc int not null default(0), FHUserID int not null default(0), FHTempID int not null default(0), FHType int not null default(0))
create table YQSFilterProfile (FID int identity(1,1) primary key, FHeadText varchar(100) not null default(''), FHRe varchar(50) not null default(''),
  FHValue varchar(500) not null default(''), FHMapName varchar(100) not null default(''), FHColType int not null default(0),
  FHSelItemCls varchar(50) not null default(''), FHSelParentID int not null default(0), FHSelFieldName varchar(100) not null default(''),
  FHLuoJi varchar(20) not null default(''), FHKuoHao varchar(20) not null default(''), FHFanKuoHao varchar(20) not null default(''),
  FHUserID int not null default(0), FHTempID int not null default(0), FHType int not null default(0))
create table YQSFilterOrderProfile (FID int identity(1,1) primary key, FHeadText varchar(100) not null default(''),
  FHMapName varchar(100) not null default(''), FHColType int not null default(0), FHSelFieldName varchar(100) not null default(''),
  OrderDesc int not null default(0), FHUserID int not null default(0), FHTempID int not null default(0), FHType int not null default(0))

-- messages, message rules, periodic reminders
create table BsMsg (FID int identity(1,1) primary key, FNo varchar(50) not null default(''), FHMsg varchar(2000) not null default(''),
  FHDate datetime not null default(getdate()), FHCDate datetime not null default(getdate()), FHSendDate datetime null,
  FBiller varchar(50) not null default(''), FParentID int not null default(0), FHSender varchar(50) not null default(''),
  FHAccManID int not null default(0), FHBillID int not null default(0), FHTempID int not null default(0), FHTiXingID int not null default(0),
  FHadRead int not null default(0))
create table BsMsgTrans (FID int not null default(0), FNo varchar(50) not null default(''), FBiller varchar(50) not null default(''),
  FParentID int not null default(0), FHClosedID int not null default(54), FHTempID int not null default(0), FHSenderID int not null default(0),
  FHEventID int not null default(0), FHFilter varchar(4000) not null default(''), FHMsg varchar(1000) not null default(''),
  FHRecID int not null default(0), FHRecMan varchar(100) not null default(''), FHFuGai int not null default(0), FHUnSendBiller int not null default(0))
create table PelbeNorDingQiTiXing (FID int not null primary key, FNo varchar(50) not null default(''), FBiller varchar(50) not null default(''),
  FParentID int not null default(0), FHCDate datetime not null default(getdate()), FHItem varchar(1000) not null default(''),
  FHDate datetime not null default(getdate()), FHPinLvID int not null default(0), FHGRJieshouID int not null default(0),
  FHGroupID int not null default(0), FHClosedID int not null default(54), FHSourID int not null default(0), FHSourTypeID int not null default(0))

-- branch closure, main screen (tips, merged titles, flow chart), help
create table PelbeNorBranch (FHPBranchID int not null default(0), FHBarnchID int not null default(0))
create table PelbeNorJiQiao (FID int not null primary key, FParentID int not null default(0), FHJiQiao varchar(2000) not null default(''))
create table PelbeNorDbTitle (FID int not null default(0), FBiller varchar(50) not null default(''), FParentID int not null default(0),
  FHTempID int not null default(0), FHMapName varchar(100) not null default(''), FHHeadText varchar(100) not null default(''),
  FHGuanLian varchar(500) not null default(''))
create table PelbeNorFlowCopy (FHGroupID int not null default(0), FHPGroupID int not null default(0))
create table t_subFunc (FID uniqueidentifier not null primary key, FName varchar(100) not null default(''), FImage image null,
  FParameter varchar(500) not null default(''), FTextColor int not null default(0), FType int not null default(0), FLeft int not null default(0),
  FTop int not null default(0), FWidth int not null default(0), FHeight int not null default(0), FFontName varchar(50) not null default(''),
  FFontSize decimal(9,2) not null default(9), FFontStyle int not null default(0), FCursor int not null default(0), FGroupID int not null default(0),
  FIndex int not null default(0), FMenuID int not null default(0))
create table PelbeNorHelp (FID int identity(1,1) primary key, FHTempID int not null default(0), FHMapName varchar(100) not null default(''),
  FHGroupID int not null default(0), FHText image null)
create table PelbeNorECKFCont (FID int not null primary key, FNo varchar(100) not null default(''), FHFile ntext null)

-- business tables the platform parts name in their own SQL
create table bsdept (FID int not null primary key, FNo varchar(100) not null default(''), FName varchar(100) not null default(''),
  FBiller varchar(50) not null default(''), FParentID int not null default(0), FHBranchID int not null default(0),
  FDeleted int not null default(-150), FHCDate datetime not null default(getdate()), FHNamePingYin varchar(100) not null default(''))
create table ststoreqty (FID int not null default(0), FStID int not null default(0), FBatchNo varchar(100) not null default(''),
  FQty decimal(28,14) not null default(0), FAmount decimal(28,14) not null default(0))
create table stpandian (FID int not null primary key, FNo varchar(100) not null default(''), FBiller varchar(50) not null default(''),
  FParentID int not null default(0), FHBranchID int not null default(0), FHCDate datetime not null default(getdate()), FHTDate datetime null)
create table fiaccountdate (FID int not null primary key, FNo varchar(100) not null default(''), FBiller varchar(50) not null default(''),
  FParentID int not null default(0), FHCDate datetime not null default(getdate()), FJieFang decimal(28,14) not null default(0),
  FDaifang decimal(28,14) not null default(0), FLastAmount decimal(28,14) not null default(0))
GO
