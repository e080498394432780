-- Rows the jobs of the built parts need on a new data file.
-- 040 event functions: the catalogue PTBaseFunction of 1142 (tree groups tgroup FType 1142) holds
-- both the functions of CalsaVan.PublicEventFunction.EventFunction (FHFuncName) and the events the
-- 007 forms raise (FNo = event name); a PTBaseFunctionExec row (1143) names one of each by FID.
-- 040's frmShowHeadText reads the row of function 11 (ShowTemplateForSelect) on event 85
-- (AEvButtonClick); the other ids are synthetic (915xxx).
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) values(915001,'01','函数',1142,0,1)
insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) values(915002,'02','事件',1142,0,1)
insert into PTBaseFunction(FID,FNo,FName,FHFuncName,FParentID) values(915011,'F01','取单号','SetFNo',915001)
insert into PTBaseFunction(FID,FNo,FName,FHFuncName,FParentID) values(915012,'F02','按SQL填充','FillRowDataBySQL',915001)
insert into PTBaseFunction(FID,FNo,FName,FHFuncName,FParentID) values(915013,'F03','选择数据','ShowDataForSelect',915001)
insert into PTBaseFunction(FID,FNo,FName,FHFuncName,FParentID) values(915014,'F04','选中行执行SQL','ButtionClick_View',915001)
insert into PTBaseFunction(FID,FNo,FName,FHFuncName,FParentID) values(915015,'F05','选择资料','SelectItem',915001)
insert into PTBaseFunction(FID,FNo,FName,FHFuncName,FParentID) values(915016,'F06','文本文件导入','ImportsFromTextFile',915001)
insert into PTBaseFunction(FID,FNo,FName,FHFuncName,FParentID) values(915017,'F07','多选返回字符串','ItemMutiSelectReturnString',915001)
insert into PTBaseFunction(FID,FNo,FName,FHFuncName,FParentID) values(915018,'F08','多选返回数据集','ItemMutiSelectReturnDataset',915001)
insert into PTBaseFunction(FID,FNo,FName,FHFuncName,FParentID) values(11,'F09','选择字段','ShowTemplateForSelect',915001)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915101,'AEvBillClosed','AEvBillClosed',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(85,'AEvButtonClick','AEvButtonClick',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915103,'AEvButtonClickEnd','AEvButtonClickEnd',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915104,'AEvCMenuItemClicked','AEvCMenuItemClicked',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915105,'AEvCMenuItemClickedBottom','AEvCMenuItemClickedBottom',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915106,'AEvCMenuItemClickedTop','AEvCMenuItemClickedTop',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915107,'AEvDGCellEnter','AEvDGCellEnter',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915108,'AEvDGCellValidatedBefore','AEvDGCellValidatedBefore',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915109,'AEvDGCellValidatedEnd','AEvDGCellValidatedEnd',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915110,'AEvDGCellValueChanged','AEvDGCellValueChanged',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915111,'AEvDGCellValueChangedBegin','AEvDGCellValueChangedBegin',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915112,'AEvDGCellValueChangedEnd','AEvDGCellValueChangedEnd',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915113,'AEvDGClick','AEvDGClick',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915114,'AEvDGClickBottom','AEvDGClickBottom',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915115,'AEvDGClickTop','AEvDGClickTop',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915116,'AEvDGDoubleClick','AEvDGDoubleClick',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915117,'AEvDGDoubleClickBottom','AEvDGDoubleClickBottom',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915118,'AEvDGDoubleClickTop','AEvDGDoubleClickTop',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915119,'AEvDGRowEnter','AEvDGRowEnter',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915120,'AEvDGRowEnterTop','AEvDGRowEnterTop',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915121,'AEvDGRowLeave','AEvDGRowLeave',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915122,'AEvDGSelectItemBefore','AEvDGSelectItemBefore',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915123,'AEvDGSelectItemEnd','AEvDGSelectItemEnd',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915124,'AEvDGSumColumnData','AEvDGSumColumnData',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915125,'AEvDGTextBoxKeyDown','AEvDGTextBoxKeyDown',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915126,'AEvDGTextBoxkeypress','AEvDGTextBoxkeypress',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915127,'AEvDGTextChanged','AEvDGTextChanged',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915128,'AEvDGTextDoubleClick','AEvDGTextDoubleClick',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915129,'AEvDisposed','AEvDisposed',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915130,'AEvFillData','AEvFillData',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915131,'AEvFormLoadEnd','AEvFormLoadEnd',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915132,'AEvHeadButtonClick','AEvHeadButtonClick',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915133,'AEvHeadCMenuItemClicked','AEvHeadCMenuItemClicked',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915134,'AEvHeadCheckBoxClick','AEvHeadCheckBoxClick',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915135,'AEvHeadCheckedChange','AEvHeadCheckedChange',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915136,'AEvHeadComboboxClick','AEvHeadComboboxClick',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915137,'AEvHeadComboboxLeave','AEvHeadComboboxLeave',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915138,'AEvHeadComboboxSelectedIndexChanged','AEvHeadComboboxSelectedIndexChanged',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915139,'AEvHeadDateTimePickGotFocus','AEvHeadDateTimePickGotFocus',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915140,'AEvHeadDateTimePickLeave','AEvHeadDateTimePickLeave',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915141,'AEvHeadDateTimePickValueChanged','AEvHeadDateTimePickValueChanged',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915142,'AEvHeadLabelClick','AEvHeadLabelClick',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915143,'AEvHeadPictureBoxClick','AEvHeadPictureBoxClick',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915144,'AEvHeadPictureBoxDbClick','AEvHeadPictureBoxDbClick',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915145,'AEvHeadSelBillEnd','AEvHeadSelBillEnd',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915146,'AEvHeadTeaxtboxkeypress','AEvHeadTeaxtboxkeypress',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915147,'AEvHeadTextChanged','AEvHeadTextChanged',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915148,'AEvHeadTextEnter','AEvHeadTextEnter',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915149,'AEvHeadTextSelectItemBefore','AEvHeadTextSelectItemBefore',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915150,'AEvHeadTextboxKeyDown','AEvHeadTextboxKeyDown',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915151,'AEvHeadTextboxLeave','AEvHeadTextboxLeave',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915152,'AEvHeadTextboxLeaveEnd','AEvHeadTextboxLeaveEnd',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915153,'AEvImportDataEnd','AEvImportDataEnd',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915154,'AEvNewBillEnd','AEvNewBillEnd',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915155,'AEvQuickFindAfter','AEvQuickFindAfter',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915156,'AEvQuickFindTextBoxKeyDown','AEvQuickFindTextBoxKeyDown',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915157,'AEvQuitInPutTextBoxKeyDown','AEvQuitInPutTextBoxKeyDown',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915158,'AEvQuitInPutTextBoxkeypress','AEvQuitInPutTextBoxkeypress',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915159,'AEvQuitInPutTextDoubleClick','AEvQuitInPutTextDoubleClick',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915160,'AEvQuitInPutTextEnter','AEvQuitInPutTextEnter',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915161,'AEvSaveBefor','AEvSaveBefor',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915162,'AEvSaveBeforeExecSQL','AEvSaveBeforeExecSQL',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915163,'AEvSaveEnd','AEvSaveEnd',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915164,'AEvShowFilterEnd','AEvShowFilterEnd',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915165,'AEvTreeViewAfterSelect','AEvTreeViewAfterSelect',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915166,'AEvTreeViewClick','AEvTreeViewClick',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915167,'AEvTreeViewTBClick','AEvTreeViewTBClick',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915168,'AEvheadTextboxClick','AEvheadTextboxClick',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915169,'AEvheadTextboxDoubleClick','AEvheadTextboxDoubleClick',915002)
insert into PTBaseFunction(FID,FNo,FName,FParentID) values(915170,'ImportDataShowEnd','ImportDataShowEnd',915002)
GO

-- -103 (form definition): the BsTransaction columns a designed bill needs for print and
-- approval: its print templates (a file in the program or PrintFileTemplate folder) and the
-- multi-level approval switches that -108 lists (FMutiCheck) and CheckFunction reads.
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue)
  select -103,0,25,'FTaoDa','单据打印模板',1,1,1,0,1,'' where not exists(select * from BsTemplate where FType=-103 and MapName='FTaoDa')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue)
  select -103,0,24,'FTaoDaQuery','列表打印模板',1,1,1,0,1,'' where not exists(select * from BsTemplate where FType=-103 and MapName='FTaoDaQuery')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue)
  select -103,0,26,'FMutiCheck','多级审核',5,1,1,0,1,'0' where not exists(select * from BsTemplate where FType=-103 and MapName='FMutiCheck')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue)
  select -103,0,27,'FMutiCheckByOrder','逐级审核',5,1,1,0,1,'0' where not exists(select * from BsTemplate where FType=-103 and MapName='FMutiCheckByOrder')
GO

-- The options every form can have (SysItemBase, the list -116 sets per form and the settings
-- dialog 042 shows under 其他设置, FHQTKJ 1): the per-form SysItem keys 007 reads with
-- GetSysItem(key, template); 'overall' rows are saved into SysItem (042 FrmSetUp.Save).
insert into SysItemBase(FID,FNo,FParentID,FHeadText,FHValue,FHRealValue,FHColTypeID,FHKey,FHName,FHQTKJ,FHAffectType,FHRemark) values(915201,'915201',2,'列表打印模板','','',-100,'QueryPrintFile','列表打印模板',1,'overall','列表打印所用的Excel模板文件')
insert into SysItemBase(FID,FNo,FParentID,FHeadText,FHValue,FHRealValue,FHColTypeID,FHKey,FHName,FHQTKJ,FHAffectType,FHRemark) values(915202,'915202',2,'列表打印标题行数','0','0',-100,'QueryPrintTitle','列表打印标题行数',1,'overall','模板中每页重复的标题行数')
insert into SysItemBase(FID,FNo,FParentID,FHeadText,FHValue,FHRealValue,FHColTypeID,FHKey,FHName,FHQTKJ,FHAffectType,FHRemark) values(915203,'915203',2,'列表打印每页行数','0','0',-100,'QueryPrintRows','列表打印每页行数',1,'overall','0 不分页')
insert into SysItemBase(FID,FNo,FParentID,FHeadText,FHValue,FHRealValue,FHColTypeID,FHKey,FHName,FHQTKJ,FHAffectType,FHRemark) values(915204,'915204',2,'单据打印每页行数','0','0',-100,'PrintRowCount','单据打印每页行数',1,'overall','0 不分页')
insert into SysItemBase(FID,FNo,FParentID,FHeadText,FHValue,FHRealValue,FHColTypeID,FHKey,FHName,FHQTKJ,FHAffectType,FHRemark) values(915205,'915205',2,'编辑全部数据','否','0',-102,'BaseEditEditAllData','编辑全部数据',1,'overall','是:表格编辑打开列表的全部记录')
GO

-- -105 edits bssubmessage as a tree form's grid (FType -1), whose save sets FHNamePingYin from
-- FHName (007 BaseDG.save): the column that table lacks.
alter table bssubmessage add FHName varchar(100) not null default('')
GO

-- 027 MRP run (Pelbenor.ObreRix.MrpRun, no menu or caller): its own tables (requirement sources,
-- work orders, run log) and the BOM expansion it calls by name.
create table MrpXuQiuLaiYuan (FHItemID int not null default(0), FHQty decimal(28,10) not null default(0), FHNeedDate datetime null,
  FHTempID int not null default(0), FHBillID int not null default(0), FHEntryID int not null default(0), FHBomID int not null default(0),
  FHBillNo varchar(50) not null default(''))
create table WorkRenWu (FID int not null primary key, FNo varchar(50) not null default(''), FBiller varchar(50) not null default(''),
  FParentID int not null default(0), FHSaOrderNo varchar(50) not null default(''), FHSaOrderID int not null default(0),
  FHSaEntryID int not null default(0), FHJHQty decimal(28,10) not null default(0), FHEDate datetime null, FHBDate datetime null,
  FHDate datetime null, FHItemNoID int not null default(0), FHDeptNoID int not null default(0))
create table MrpMsg (FNo varchar(50) not null default(''), FBiller varchar(50) not null default(''), FHDate datetime null,
  FHDateTime datetime null, FHMsg varchar(500) not null default(''))
insert into BsMaxID(FTable,FID) values('WorkRenWu',0)
GO
-- MutiBomExpand @Levels, @BomID, @Flag: the rows an item made by BOM @BomID needs for one unit of
-- it, to @Levels levels: the item itself (level 0, quantity 1) and the lines of each in-use BOM
-- (FHZhuangTaiID 7) below it, the quantity multiplied down the levels (line quantity / the
-- quantity the BOM makes); with the item's lead time, FPType 1 for an item made by an in-use BOM
-- (0: bought) and the BOM the row comes from. Its one caller passes @Flag 0.
create procedure MutiBomExpand @Levels int, @BomID int, @Flag int
as
begin
  set nocount on
  create table #Bom (FLevel int, FEItemNoID int, FEQty decimal(28,10), FHBomID int)
  insert into #Bom(FLevel,FEItemNoID,FEQty,FHBomID) select 0, FHItemNoID, 1, FID from bsbom where FID=@BomID
  declare @Level int
  set @Level = 0
  while @Level < @Levels and exists(select * from #Bom where FLevel=@Level)
  begin
    insert into #Bom(FLevel,FEItemNoID,FEQty,FHBomID)
    select @Level+1, e.FEItemNoID, a.FEQty*e.FEQty/(case when b.FHQty=0 then 1 else b.FHQty end), b.FID
    from #Bom a, bsbom b, BsBomEntry e
    where a.FLevel=@Level and b.FHItemNoID=a.FEItemNoID and b.FHZhuangTaiID=7 and e.FEID=b.FID
    set @Level = @Level + 1
  end
  select a.FEItemNoID, a.FEQty, isnull(c.FHTiQianQi,0) FHTiQianQi,
    case when exists(select * from bsbom d where d.FHItemNoID=a.FEItemNoID and d.FHZhuangTaiID=7) then 1 else 0 end FPType, a.FHBomID
  from #Bom a left join bsitem c on a.FEItemNoID=c.FID order by a.FLevel
  drop table #Bom
  set nocount off
end
GO
