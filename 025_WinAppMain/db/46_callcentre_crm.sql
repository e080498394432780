-- Call centre (032 DalnoDor.dll) and customer management (041 PelbeNor.CustManagement.dll): their
-- tables, templates, buttons, settings and menus. bscust and bszhiyuan are in 30_business_tables.sql.
-- Template ids, fields, button keys and the tables SSCustFenPei, SSGongZuoLXD, SSHeTongGuanLi,
-- PelbeNorCustCont and CrmJieDian are the code's own. The code names no table for the recordings
-- (1086), the SMS and mail texts (1001128, 1001131) and the customer service sheets (1072), and no
-- template for the employees, the customer stages and the fill-rate report: those are 921001-921003
-- over tables named here. Synthetic ids: 921000-921999.
-- Which class a template row names (one per column): 1001 list DalnoDor.QueryTrans, card
-- DalnoDor.txtbutton; 10151 card DalnoDor.TextTabl; 10003/1072 card PelbeNor.CustManagement.TextEdit.
-- 041's TextTab (10151) is named by no row (README).
-- ColType: 1 text, 3 drop-down (-105 list), 6 date, 7 integer, 12 button; FType -2 list with grid
-- editor, -6 list with card, -10 card with tabs.

create table SSLuYin (FID int not null primary key, FNo varchar(50) not null default(''), FHPh varchar(50) not null default(''),
  FHFileName varchar(300) not null default(''), FHHost varchar(100) not null default(''), FHDate datetime not null default(getdate()),
  FBiller varchar(50) not null default(''))
create table SSDuanXinMoBan (FID int not null primary key, FNo varchar(50) not null default(''), FHDXNR varchar(500) not null default(''),
  FParentID int not null default(0), FBiller varchar(50) not null default(''))
create table SSYouJianMoBan (FID int not null primary key, FNo varchar(50) not null default(''), FHBT varchar(200) not null default(''),
  FHYJZW varchar(4000) not null default(''), FParentID int not null default(0), FBiller varchar(50) not null default(''))
create table SSYouXiaoLv (FID int not null primary key, FHSJBH varchar(100) not null default(''), FHSFYLXYX varchar(10) not null default(''),
  FHZS int not null default(0), FBiller varchar(50) not null default(''))
create table CrmJieDian (FID int not null primary key, FNo varchar(50) not null default(''), FHName varchar(100) not null default(''),
  FHDaiBan varchar(200) not null default(''), FParentID int not null default(0), FBiller varchar(50) not null default(''))
create table PelbeNorCustCont (FID int not null primary key, FNo varchar(50) not null default(''), FHDate datetime not null default(getdate()),
  FHCustNoID int not null default(0), FHZhuangTaiID int not null default(0), FHCont varchar(2000) not null default(''),
  FBiller varchar(50) not null default(''))
create table SSKeHuFuWu (FID int not null primary key, FNo varchar(50) not null default(''), FHDate datetime not null default(getdate()),
  FHCustNoID int not null default(0), FHStaID int not null default(0), FHBenCi varchar(1000) not null default(''),
  FHRemark varchar(4000) not null default(''), FBiller varchar(50) not null default(''))
create table SSCustFenPei (FID int identity(1,1) primary key, FHKHID int not null default(0), FHYWYBHID int not null default(0),
  FBiller varchar(50) not null default(''))
create table SSGongZuoLXD (FID int not null primary key, FNo varchar(50) not null default(''), FHDate datetime not null default(getdate()),
  FHFanKui varchar(1000) not null default(''), FHLiShi varchar(4000) not null default(''), FHAnswer varchar(1000) not null default(''),
  FHAnswerLiShi varchar(4000) not null default(''), FBiller varchar(50) not null default(''))
create table SSHeTongGuanLi (FID int not null primary key, FNo varchar(100) not null default(''), FHKeHu varchar(200) not null default(''),
  FHKHSFZ varchar(50) not null default(''), FHKHDH varchar(50) not null default(''), FHKHDZ varchar(300) not null default(''),
  FHZhongBaoRen varchar(100) not null default(''), FHZBRSFZ varchar(50) not null default(''), FHZBRDZ varchar(300) not null default(''),
  FHZBRDH varchar(50) not null default(''), FHBDate datetime null, FHEDate datetime null, FHGuiDangDate datetime null, FHHTDate datetime null,
  FHHTZTID int not null default(0), FHClosedID int not null default(54), FBiller varchar(50) not null default(''))
GO

-- forms
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName,FTransPosEdit,FTransNameEdit) values
  (1001,'1001',-6,1,'客户资料','客户资料','bscust',1001,'全部客户',-141,'DalnoDor.dll','DalnoDor.QueryTrans','DalnoDor.dll','DalnoDor.txtbutton'),
  (10151,'10151',-10,1,'客户信息卡','客户信息卡','bscust',0,'',0,'','','DalnoDor.dll','DalnoDor.TextTabl'),
  (1086,'1086',-2,1,'通话录音','通话录音','SSLuYin',0,'',-140,'DalnoDor.dll','DalnoDor.QueryTrans','',''),
  (1001128,'1001128',-2,1,'短信模板','短信模板','SSDuanXinMoBan',0,'全部',-140,'','','',''),
  (1001131,'1001131',-2,1,'邮件模板','邮件模板','SSYouJianMoBan',0,'全部',-140,'','','',''),
  (921003,'921003',-2,1,'数据有效率','数据有效率','SSYouXiaoLv',0,'',-140,'DalnoDor.dll','DalnoDor.FilterRateReporter','',''),
  (921001,'921001',-2,1,'职员','职员','bszhiyuan',0,'全部',-140,'','','',''),
  (921002,'921002',-2,1,'客户阶段','客户阶段','CrmJieDian',0,'全部',-140,'','','',''),
  (10148,'10148',-2,1,'客户分配','客户分配','bscust',0,'',-140,'PelbeNor.CustManagement.dll','PelbeNor.CustManagement.QueryTrans','',''),
  (10149,'10149',-2,1,'客户信息','客户信息','bscust',0,'',-140,'PelbeNor.CustManagement.dll','PelbeNor.CustManagement.QueryTrans','',''),
  (10150,'10150',-2,1,'业务员','选择业务员','SSCustFenPei',0,'',-140,'','','PelbeNor.CustManagement.dll','PelbeNor.CustManagement.BaseDgTrans'),
  (10003,'10003',-6,1,'客户联系记录','客户联系记录','PelbeNorCustCont',0,'',-141,'PelbeNor.CustManagement.dll','PelbeNor.CustManagement.QueryTrans','PelbeNor.CustManagement.dll','PelbeNor.CustManagement.TextEdit'),
  (1072,'1072',-6,1,'客户服务','客户服务','SSKeHuFuWu',0,'',-141,'','','PelbeNor.CustManagement.dll','PelbeNor.CustManagement.TextEdit'),
  (10196,'10196',-6,1,'工作联系单','工作联系单','SSGongZuoLXD',0,'',-141,'','','PelbeNor.CustManagement.dll','PelbeNor.CustManagement.SSGongZuoLXD'),
  (10193,'10193',-6,1,'合同管理','合同','SSHeTongGuanLi',0,'',-141,'','','PelbeNor.CustManagement.dll','PelbeNor.CustManagement.TextTransHeTong')

-- fields: FType, FPage, FIndex, MapName, HeadText, ColType, Visible, FVisibleEdit, FReadOnly, NeedSave, SelItemCls, SelFieldName, SelParentID, DValue, FEditType, FMutiLine
-- 1001 customer card; its head buttons dial (FHHB1-3), text (FHF1-3), mail (FHLL) and open the contact person (FHCK)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,DValue,FEditType,FMutiLine) values
  (1001,0,1,'FNo','客户编号',1,1,1,0,1,'','',0,'',0,0), (1001,0,2,'FHName','客户名称',1,1,1,0,1,'','',0,'',0,0),
  (1001,0,3,'FHZJS','联系人',1,1,1,0,1,'','',0,'',0,0), (1001,0,4,'FHPh','手机',1,1,1,0,1,'','',0,'',0,0),
  (1001,0,5,'FHGSDH','公司电话',1,1,1,0,1,'','',0,'',0,0), (1001,0,6,'FHKHDH3','其他电话',1,1,1,0,1,'','',0,'',0,0),
  (1001,0,7,'FHMail','邮箱',1,1,1,0,1,'','',0,'',0,0), (1001,0,8,'FHweb','网址',1,0,1,0,1,'','',0,'',0,0),
  (1001,0,9,'FHLRRY','录入人员',1,0,1,0,1,'','',0,'biller',0,0), (1001,0,10,'FHJDSJ','接待时间',1,1,1,1,1,'','',0,'',0,0),
  (1001,0,11,'FHHFSJ','回访时间',1,1,1,1,1,'','',0,'',0,0), (1001,0,12,'FHLDCS','来电次数',7,0,1,0,1,'','',0,'0',0,0),
  (1001,0,13,'FHJGID','单位(0 联系人)',7,0,1,0,1,'','',0,'0',0,0), (1001,0,14,'FHBZ','备注',1,1,1,0,1,'','',0,'',0,1),
  (1001,0,15,'FHHB1','拨手机',12,0,1,0,0,'','',0,'',0,0), (1001,0,16,'FHHB2','拨公司电话',12,0,1,0,0,'','',0,'',0,0),
  (1001,0,17,'FHHB3','拨其他电话',12,0,1,0,0,'','',0,'',0,0), (1001,0,18,'FHF1','短信(模板)',12,0,1,0,0,'','',0,'',0,0),
  (1001,0,19,'FHF2','短信公司电话',12,0,1,0,0,'','',0,'',0,0), (1001,0,20,'FHF3','短信其他电话',12,0,1,0,0,'','',0,'',0,0),
  (1001,0,21,'FHLL','发邮件',12,0,1,0,0,'','',0,'',0,0), (1001,0,22,'FHCK','查看联系人',12,0,1,0,0,'','',0,'',0,0),
  (1001,0,23,'FParentID','分组',7,0,0,1,1,'','',0,'0',0,0), (1001,0,24,'FBiller','制单人',1,0,0,1,1,'','',0,'',0,0),
  (1001,0,25,'FID','内码',7,0,0,1,1,'','',0,'0',1,0), (1001,0,26,'FInDb','保存标志',7,0,0,1,0,'','',0,'0',1,0)
-- 10151: the head is template 1001 (row FPage 0: SelItemCls), the tab the contact records of the customer
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,DValue,FEditType,FMutiLine) values
  (10151,0,1,'FID','客户',7,1,1,0,1,'1001','FID',0,'',0,0), (10151,1,1,'FHCustNo_FHCustNoID','联系记录',1,1,1,0,1,'10003','FHCustNo_FHCustNoID',0,'',0,0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,DValue,FEditType,FMutiLine) values
  (1086,0,1,'FNo','编号',1,1,1,0,1,'','',0,'',0,0), (1086,0,2,'FHPh','号码',1,1,1,0,1,'','',0,'',0,0),
  (1086,0,3,'FHDate','时间',6,1,1,0,1,'','',0,'getdate',0,0), (1086,0,4,'FHFileName','录音文件',1,1,1,0,1,'','',0,'',0,0),
  (1086,0,5,'FHHost','录音服务器',1,1,1,0,1,'','',0,'',0,0), (1086,0,6,'FID','内码',7,0,0,1,1,'','',0,'0',1,0),
  (1086,0,7,'FInDb','保存标志',7,0,0,1,0,'','',0,'0',1,0),
  (1001128,0,1,'FNo','编号',1,1,1,0,1,'','',0,'',0,0), (1001128,0,2,'FHDXNR','短信内容',1,1,1,0,1,'','',0,'',0,0),
  (1001128,0,3,'FID','内码',7,0,0,1,1,'','',0,'0',1,0), (1001128,0,4,'FInDb','保存标志',7,0,0,1,0,'','',0,'0',1,0),
  (1001131,0,1,'FNo','编号',1,1,1,0,1,'','',0,'',0,0), (1001131,0,2,'FHBT','邮件标题',1,1,1,0,1,'','',0,'',0,0),
  (1001131,0,3,'FHYJZW','邮件正文',1,1,1,0,1,'','',0,'',0,0), (1001131,0,4,'FID','内码',7,0,0,1,1,'','',0,'0',1,0),
  (1001131,0,5,'FInDb','保存标志',7,0,0,1,0,'','',0,'0',1,0),
  (921003,0,1,'FHSJBH','数据编号',1,1,1,0,1,'','',0,'',0,0), (921003,0,2,'FHSFYLXYX','有效(√)',1,1,1,0,1,'','',0,'',0,0),
  (921003,0,3,'FHZS','总数',7,1,1,1,1,'','',0,'0',0,0), (921003,0,4,'FID','内码',7,0,0,1,1,'','',0,'0',1,0),
  (921003,0,5,'FInDb','保存标志',7,0,0,1,0,'','',0,'0',1,0),
  (921001,0,1,'FNo','职员编号',1,1,1,0,1,'','',0,'',0,0), (921001,0,2,'FHName','姓名',1,1,1,0,1,'','',0,'',0,0),
  (921001,0,3,'FHFenji','分机号',1,1,1,0,1,'','',0,'',0,0), (921001,0,4,'FHYXZH','邮箱帐号',1,1,1,0,1,'','',0,'',0,0),
  (921001,0,5,'FHYXMM','邮箱密码',1,0,1,0,1,'','',0,'',0,0), (921001,0,6,'FHSMTP','SMTP服务器',1,1,1,0,1,'','',0,'',0,0),
  (921001,0,7,'FID','内码',7,0,0,1,1,'','',0,'0',1,0), (921001,0,8,'FInDb','保存标志',7,0,0,1,0,'','',0,'0',1,0),
  (921002,0,1,'FNo','编号',1,1,1,0,1,'','',0,'',0,0), (921002,0,2,'FHName','阶段',1,1,1,0,1,'','',0,'',0,0),
  (921002,0,3,'FHDaiBan','待办',1,1,1,0,1,'','',0,'',0,0), (921002,0,4,'FID','内码',7,0,0,1,1,'','',0,'0',1,0),
  (921002,0,5,'FInDb','保存标志',7,0,0,1,0,'','',0,'0',1,0)
-- 041: 10148 customers to assign (toolbar Create), 10149 customers (double click: 10151),
-- 10150 the salespeople picked for them (FHYWYBH_FHYWYBHID = bszhiyuan.FID)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,DValue,FEditType,FMutiLine) values
  (10148,0,1,'FNo','客户编号',1,1,1,1,1,'','',0,'',0,0), (10148,0,2,'FHName','客户名称',1,1,1,1,1,'','',0,'',0,0),
  (10148,0,3,'FHPh','手机',1,1,1,1,1,'','',0,'',0,0), (10148,0,4,'FID','内码',7,0,0,1,1,'','',0,'0',1,0),
  (10149,0,1,'FNo','客户编号',1,1,1,1,1,'','',0,'',0,0), (10149,0,2,'FHName','客户名称',1,1,1,1,1,'','',0,'',0,0),
  (10149,0,3,'FHZJS','联系人',1,1,1,1,1,'','',0,'',0,0), (10149,0,4,'FHPh','手机',1,1,1,1,1,'','',0,'',0,0),
  (10149,0,5,'FID','内码',7,0,0,1,1,'','',0,'0',1,0),
  (10150,0,1,'FHYWYBH','业务员编号',1,1,1,0,0,'921001','FNo',0,'',0,0), (10150,0,2,'FHYWYBH_FHName','业务员',1,1,1,1,0,'','FHName',0,'',0,0),
  (10150,0,3,'FHYWYBH_FHYWYBHID','业务员ID',7,0,0,1,1,'','FID',0,'0',0,0), (10150,0,4,'FID','内码',7,0,0,1,1,'','',0,'0',1,0),
  (10150,0,5,'FInDb','保存标志',7,0,0,1,0,'','',0,'0',1,0)
-- 10003 contact records (status from the customer stage CrmJieDian), 1072 service sheets
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,DValue,FEditType,FMutiLine) values
  (10003,0,1,'FNo','编号',1,1,1,0,1,'','',0,'',0,0), (10003,0,2,'FHDate','日期',6,1,1,0,1,'','',0,'getdate',0,0),
  (10003,0,3,'FHCustNo','客户编号',1,1,1,0,0,'1001','FNo',0,'',0,0), (10003,0,4,'FHCustNo_FHName','客户',1,1,1,1,0,'','FHName',0,'',0,0),
  (10003,0,5,'FHCustNo_FHCustNoID','客户ID',7,0,0,1,1,'','FID',0,'0',0,0),
  (10003,0,6,'FHZhuangTai','阶段',1,1,1,0,0,'921002','FNo',0,'',0,0), (10003,0,7,'FHZhuangTai_FHZTName','阶段名称',1,1,1,1,0,'','FHName',0,'',0,0),
  (10003,0,8,'FHZhuangTai_FHDaiBanS','待办',1,1,1,1,0,'','FHDaiBan',0,'',0,0), (10003,0,9,'FHZhuangTai_FHZhuangTaiID','阶段ID',7,0,0,1,1,'','FID',0,'0',0,0),
  (10003,0,10,'FHCont','联系内容',1,1,1,0,1,'','',0,'',0,1), (10003,0,11,'FBiller','制单人',1,1,0,1,1,'','',0,'',0,0),
  (10003,0,12,'FID','内码',7,0,0,1,1,'','',0,'0',1,0),
  (1072,0,1,'FNo','编号',1,1,1,0,1,'','',0,'',0,0), (1072,0,2,'FHDate','日期',6,1,1,0,1,'','',0,'getdate',0,0),
  (1072,0,3,'FHCustNo','客户编号',1,1,1,0,0,'1001','FNo',0,'',0,0), (1072,0,4,'FHCustNo_FHName','客户',1,1,1,1,0,'','FHName',0,'',0,0),
  (1072,0,5,'FHCustNo_FHCustNoID','客户ID',7,0,0,1,1,'','FID',0,'0',0,0),
  (1072,0,6,'FHSta','状态',3,1,1,0,0,'-105','FName',921400,'',0,0), (1072,0,7,'FHSta_FName','状态名称',1,1,1,1,0,'','FName',0,'',0,0),
  (1072,0,8,'FHSta_FHStaID','状态ID',7,0,0,1,1,'','FID',0,'0',0,0),
  (1072,0,9,'FHBenCi','本次处理',1,0,1,0,1,'','',0,'',0,1), (1072,0,10,'FHRemark','处理记录',1,1,1,1,1,'','',0,'',0,1),
  (1072,0,11,'FID','内码',7,0,0,1,1,'','',0,'0',1,0)
-- 10196 work contact sheets, 10193 contracts (status list 921401; 10073 = carried over)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,SelItemCls,SelFieldName,SelParentID,DValue,FEditType,FMutiLine) values
  (10196,0,1,'FNo','编号',1,1,1,0,1,'','',0,'',0,0), (10196,0,2,'FHDate','日期',6,1,1,0,1,'','',0,'getdate',0,0),
  (10196,0,3,'FHFanKui','反馈',1,0,1,0,1,'','',0,'',0,1), (10196,0,4,'FHLiShi','反馈记录',1,1,1,1,1,'','',0,'',0,1),
  (10196,0,5,'FHAnswer','回复',1,0,1,0,1,'','',0,'',0,1), (10196,0,6,'FHAnswerLiShi','回复记录',1,1,1,1,1,'','',0,'',0,1),
  (10196,0,7,'FBiller','制单人',1,1,0,1,1,'','',0,'',0,0), (10196,0,8,'FID','内码',7,0,0,1,1,'','',0,'0',1,0),
  (10193,0,1,'FNo','合同编号',1,1,1,0,1,'','',0,'',0,0), (10193,0,2,'FHKeHu','客户',1,1,1,0,1,'','',0,'',0,0),
  (10193,0,3,'FHC','调用旧合同',12,0,1,0,0,'','',0,'',0,0),
  (10193,0,4,'FHKHSFZ','客户身份证',1,1,1,0,1,'','',0,'',0,0), (10193,0,5,'FHKHDH','客户电话',1,1,1,0,1,'','',0,'',0,0),
  (10193,0,6,'FHKHDZ','客户地址',1,1,1,0,1,'','',0,'',0,0), (10193,0,7,'FHZhongBaoRen','承包人',1,1,1,0,1,'','',0,'',0,0),
  (10193,0,8,'FHZBRSFZ','承包人身份证',1,1,1,0,1,'','',0,'',0,0), (10193,0,9,'FHZBRDZ','承包人地址',1,1,1,0,1,'','',0,'',0,0),
  (10193,0,10,'FHZBRDH','承包人电话',1,1,1,0,1,'','',0,'',0,0), (10193,0,11,'FHBDate','开始日期',6,1,1,0,1,'','',0,'getdate',0,0),
  (10193,0,12,'FHEDate','结束日期',6,1,1,0,1,'','',0,'getdate',0,0), (10193,0,13,'FHGuiDangDate','归档日期',6,1,1,0,1,'','',0,'getdate',0,0),
  (10193,0,14,'FHHTDate','签订日期',6,1,1,0,1,'','',0,'getdate',0,0),
  (10193,0,15,'FHHTZT','合同状态',3,1,1,0,0,'-105','FName',921401,'',0,0), (10193,0,16,'FHHTZT_FName','状态',1,1,1,1,0,'','FName',0,'',0,0),
  (10193,0,17,'FHHTZT_FHHTZTID','状态ID',7,0,0,1,1,'','FID',0,'0',0,0),
  (10193,0,18,'FHClosed','关闭',3,1,1,1,0,'-105','FName',386,'',0,0), (10193,0,19,'FHClosed_FName','关闭状态',1,0,0,1,0,'','FName',0,'',0,0),
  (10193,0,20,'FHClosed_FHClosedID','关闭ID',7,0,0,1,1,'','FID',0,'54',0,0), (10193,0,21,'FID','内码',7,0,0,1,1,'','',0,'0',1,0)

-- list toolbars (FHInQuery 1) that differ from the default set -110
insert into bsbutton(FID,FHType,FHIndex,FHKey,FHName,FHItemType,FHInQuery) values
  (921300,1086,1,'BoFangLuYin','播放录音',1,1), (921301,1086,2,'Filter','过滤',1,1), (921302,1086,3,'Reflesh','刷新',1,1), (921303,1086,4,'Exits','退出',1,1),
  (921310,10148,1,'Create','分配业务员',1,1), (921311,10148,2,'Filter','过滤',1,1), (921312,10148,3,'Reflesh','刷新',1,1), (921313,10148,4,'Exits','退出',1,1),
  (921320,10149,1,'Filter','过滤',1,1), (921321,10149,2,'Reflesh','刷新',1,1), (921322,10149,3,'Exits','退出',1,1)
-- lists that show all their rows when opened (BsSQL.FKey 1: run the query without a saved filter)
insert into BsSQL(FID,FKey,FFieldName,FSQL) values (1001,'1','',''), (1086,'1','',''), (1001128,'1','',''), (1001131,'1','',''),
  (921001,'1','',''), (921002,'1','',''), (921003,'1','',''), (10148,'1','',''), (10149,'1','',''), (10003,'1','',''), (1072,'1','',''),
  (10196,'1','',''), (10193,'1','','')

-- settings: the voice server (this machine), the dial prefix, the SMS gateway account and text
insert into SysItem(FID,FNo,FParentID,FHeadText,FHValue,FHRealValue,FBillID,FHKey,FHName,FHRemark) values
  (921600,'921600',2,'语音服务器地址','127.0.0.1','127.0.0.1',0,'yyserveripaddress','语音服务器地址','呼叫中心连接的语音服务器,空则不拨号'),
  (921601,'921601',2,'拨号前缀','9','9',0,'bhqz','拨号前缀','拨外线时加在号码前'),
  (921602,'921602',2,'短信帐号','pingtai','pingtai',0,'dxzch','短信帐号','短信网关的注册帐号'),
  (921603,'921603',2,'短信密码','pingtai','pingtai',0,'dxmm','短信密码','短信网关的密码'),
  (921604,'921604',2,'短信内容','尊敬的客户您好，感谢您的来电。','尊敬的客户您好，感谢您的来电。',0,'dxnr','短信内容','卡片上发短信的内容')

-- lists of the drop-downs (bssubmessage under tgroup FType -105)
insert into tgroup(FID,FNo,FName,FType,FParentID) values (921400,'921400','服务状态',-105,0), (921401,'921401','合同状态',-105,0)
insert into bssubmessage(FID,FNo,FName,FParentID) values (921410,'01','待处理',921400), (921411,'02','已处理',921400),
  (921420,'01','执行中',921401), (10073,'02','已结转',921401)
-- customer groups (tgroup FType 1001)
insert into tgroup(FID,FNo,FName,FType,FParentID) values (921500,'01','默认客户',1001,0)

-- sample rows; the administrator (bsuser.FHEmpNoID 1) is employee 1, extension 8001
insert into bszhiyuan(FID,FNo,FHName,FHFenji,FHYXZH,FHYXMM,FHSMTP) values (1,'E001','管理员','8001','admin@pingtai.example','pingtai','127.0.0.1'),
  (2,'E002','王芳','8002','wangfang@pingtai.example','pingtai','127.0.0.1'), (3,'E003','刘强','8003','liuqiang@pingtai.example','pingtai','127.0.0.1')
insert into bscust(FID,FNo,FHName,FParentID,FHZJS,FHPh,FHGSDH,FHKHDH3,FHMail,FHJGID) values
  (1,'C001','华东贸易公司',921500,'张明','13800000001','02161234567','02167654321','huadong@customer.example',1),
  (2,'C002','张明',921500,'','13900000002','02161234568','','zhangming@customer.example',0),
  (3,'C003','北方机械厂',921500,'李华','13700000003','01062345678','','beifang@customer.example',1)
insert into CrmJieDian(FID,FNo,FHName,FHDaiBan) values (1,'01','初次接触','寄送资料'), (2,'02','意向','报价'), (3,'03','成交','回访')
insert into SSLuYin(FID,FNo,FHPh,FHFileName,FHHost) values (1,'0001','13800000001','rec\0001.wav','127.0.0.1')
insert into SSDuanXinMoBan(FID,FNo,FHDXNR) values (1,'01','您好，您订购的产品已发货，请注意查收。')
insert into SSYouJianMoBan(FID,FNo,FHBT,FHYJZW) values (1,'01','产品资料','您好，附上我公司的产品资料，请查阅。')
insert into BsMaxID(FTable,FID) select t.FTable,t.FID from (select 'bscust' FTable,3 FID union all select 'bszhiyuan',3 union all
  select 'SSLuYin',1 union all select 'SSDuanXinMoBan',1 union all select 'SSYouJianMoBan',1 union all select 'SSYouXiaoLv',0 union all
  select 'CrmJieDian',3 union all select 'PelbeNorCustCont',0 union all select 'SSKeHuFuWu',0 union all select 'SSGongZuoLXD',0 union all
  select 'SSHeTongGuanLi',0) t where not exists(select * from BsMaxID b where b.FTable=t.FTable)

-- menus under the business group 100: 呼叫中心 (032) and 客户管理 (041); bohao opens the dial pad
insert into tgroup(FID,FNo,FName,FType,FParentID) select 100,'10','业务',-100,0 where not exists(select * from tgroup where FID=100)
insert into tgroup(FID,FNo,FName,FType,FParentID) values (921100,'1046','呼叫中心',-100,100), (921101,'104601','客户资料',-100,921100),
  (921102,'104602','客户信息卡',-100,921100), (921103,'104603','通话录音',-100,921100), (921104,'104604','拨号',-100,921100),
  (921105,'104605','数据有效率',-100,921100), (921106,'104606','短信模板',-100,921100), (921107,'104607','邮件模板',-100,921100),
  (921108,'104608','职员',-100,921100),
  (921110,'1047','客户管理',-100,100), (921111,'104701','客户分配',-100,921110), (921112,'104702','客户信息',-100,921110),
  (921113,'104703','客户联系记录',-100,921110), (921114,'104704','客户阶段',-100,921110), (921115,'104705','客户服务',-100,921110),
  (921116,'104706','工作联系单',-100,921110), (921117,'104707','合同管理',-100,921110)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) values (921201,'104601',921101,1001,1), (921202,'104602',921102,10151,2),
  (921203,'104603',921103,1086,3), (921205,'104605',921105,921003,5), (921206,'104606',921106,1001128,6),
  (921207,'104607',921107,1001131,7), (921208,'104608',921108,921001,8),
  (921211,'104701',921111,10148,11), (921212,'104702',921112,10149,12), (921213,'104703',921113,10003,13),
  (921214,'104704',921114,921002,14), (921215,'104705',921115,1072,15), (921216,'104706',921116,10196,16),
  (921217,'104707',921117,10193,17)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex,FHTransName,FHTransType,FHKey) values (921204,'104604',921104,0,4,'DalnoDor.dll','DalnoDor.mainclick','bohao')
insert into bsrightlist(FID,FName,FParentID) values ('bohao_001','拨号',921104)
GO
