-- SMS queue of 029 (CalsaVan.ZenleVia): SendMsg / CustSendMsg put messages into OutBox; the SMS
-- server screen MsgSever sends the oldest row through the modem and moves it to SendedOutBox.
-- Menus of the two sending dialogs (029 manuclick.ManuClick by FHKey) in the business group 100,
-- and the rights manuclick checks (SendMobileMsg_002, MobileMsgGroup_002); the server screen's
-- menu opens its card (FHShowEdit), which checks 914100_002 for a new record.
insert into tgroup(FID,FNo,FName,FType,FParentID) select 100,'10','业务',-100,0 where not exists(select * from tgroup where FID=100)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(913001,'1029','短信',-100,100)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(913002,'102901','发送短信',-100,913001)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(913003,'102902','群发短信',-100,913001)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(913004,'102903','短信服务',-100,913001)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex,FHTransName,FHTransType,FHKey) values(913002,'102901',913002,0,1,'CalsaVan.ZenleVia.dll','CalsaVan.ZenleVia.manuclick','SendMobileMsg')
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex,FHTransName,FHTransType,FHKey) values(913003,'102902',913003,0,2,'CalsaVan.ZenleVia.dll','CalsaVan.ZenleVia.manuclick','SendMobileMsgGroup')
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex,FHShowEdit) values(913004,'102903',913004,914100,3,1)
insert into bsrightlist(FID,FName,FGroupID,FParentID) values('SendMobileMsg_002','发送短信',0,913002)
insert into bsrightlist(FID,FName,FGroupID,FParentID) values('MobileMsgGroup_002','群发短信',0,913003)
insert into bsrightlist(FID,FName,FGroupID,FParentID) values('914100_002','短信服务',0,913004)
create table OutBox (id int identity(1,1) primary key, username varchar(100) not null default(''),
  mbno varchar(50) not null default(''), Msg varchar(1000) not null default(''), SendTime datetime not null default(getdate()))
create table SendedOutBox (id int identity(1,1) primary key, username varchar(100) not null default(''),
  mbno varchar(50) not null default(''), Msg varchar(1000) not null default(''), SendTime datetime not null default(getdate()))
go
-- 914100: the SMS server screen, a card (BaseText) that 029's MsgSever drives: COM port FHCom (its last character
-- is the port number), start button FHQiDong, status text FHZhuangTAi. Nothing is saved from it.
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FTransPosEdit,FTransNameEdit)
  values(914100,'914100',-6,1,'短信服务','短信服务','CalsaVan.ZenleVia.dll','CalsaVan.ZenleVia.MsgSever')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue,SelItemCls,SelFieldName,SelParentID) values(914100,0,1,'FHCom','COM口',1,1,1,0,0,'COM1','','',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue,SelItemCls,SelFieldName,SelParentID) values(914100,0,2,'FHQiDong','启动服务',12,1,1,0,0,'','','',0)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue,SelItemCls,SelFieldName,SelParentID) values(914100,0,3,'FHZhuangTAi','状态',1,1,1,1,0,'','','',0)
