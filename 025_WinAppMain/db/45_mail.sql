-- 010 mail client (Pelbenor.PingTai.GarneVan.MailListForm, opened from the menu row FHKey 'MailListForm').
-- Mailboxes (GarneVanAdd, edited in the card form 1123 that the mail screen's 邮箱设置 opens); mails
-- (t_MailBody, FType 1 received / 2 sent / 3 waiting to be sent, FUID the POP3 unique id of a received mail
-- or the Message-ID of a written one), their raw MIME text (t_RecvMail_Data), attachments (t_MailAttachment),
-- the customers of a bulk mail (t_MailBCCList, FSendFlag 0 to send / 1 sent) and the auto-send queue.
create table GarneVanAdd (FID int not null primary key, FHMailName varchar(100) not null default(''),
  FHPop varchar(100) not null default(''), FHPopDK int not null default(110), FHPopAcc varchar(100) not null default(''),
  FHPopMiMa varchar(100) not null default(''), FHSMTP varchar(100) not null default(''), FHSMTPDK int not null default(25))
create table t_MailBody (FID int not null primary key, FMailAddress varchar(40) not null default(''),
  FTo varchar(1000) not null default(''), FFrom varchar(80) not null default(''), FCC varchar(1000) not null default(''),
  FSubject varchar(500) not null default(''), FDate datetime null, FBody ntext null, FSize int not null default(0),
  FType int not null default(0), FUID varchar(50) not null default(''))
create table t_RecvMail_Data (FID int not null primary key, FFile image null)
create table t_MailAttachment (FID int not null, FIndex int not null, FFileName varchar(300) not null default(''),
  FSize int not null default(0))
create table t_MailBCCList (FID int not null, FCustID int not null, FSendFlag int not null default(0))
create table t_AutoSendMail (FID int identity(1,1) primary key, FTo varchar(1000) not null default(''),
  FSubject varchar(500) not null default(''), FBody ntext null, FSendFlag int not null default(0))
insert into BsMaxID(FTable,FID) values('t_MailBody',0)
insert into BsMaxID(FTable,FID) values('GarneVanAdd',1)
GO

-- 1123: the mailboxes, a list with a card (BaseText) per mailbox.
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FHBillTypeID)
  values(1123,'1123',-6,1,'邮箱设置','邮箱设置','GarneVanAdd',-141)
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(1123,0,1,'FHMailName','邮箱',1,1,1,0,1,'')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(1123,0,2,'FHPop','POP3服务器',1,1,1,0,1,'')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(1123,0,3,'FHPopDK','POP3端口',7,1,1,0,1,'110')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(1123,0,4,'FHPopAcc','帐号',1,1,1,0,1,'')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(1123,0,5,'FHPopMiMa','密码',1,0,1,0,1,'')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(1123,0,6,'FHSMTP','SMTP服务器',1,1,1,0,1,'')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue) values(1123,0,7,'FHSMTPDK','SMTP端口',7,1,1,0,1,'25')
insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave,DValue,FEditType) values(1123,0,8,'FID','内码',7,0,0,1,1,'0',1)
insert into bsrightlist(FID,FName,FGroupID,FParentID) values('1123_001','邮箱设置查看',0,920001)
insert into bsrightlist(FID,FName,FGroupID,FParentID) values('1123_002','邮箱设置新增',0,920001)
insert into bsrightlist(FID,FName,FGroupID,FParentID) values('1123_003','邮箱设置修改',0,920001)
insert into bsrightlist(FID,FName,FGroupID,FParentID) values('1123_004','邮箱设置删除',0,920001)
GO

-- the menu: 业务 > 邮件 > 邮件 (the mail screen), with its view right
insert into tgroup(FID,FNo,FName,FType,FParentID) select 100,'10','业务',-100,0 where not exists(select * from tgroup where FID=100)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(920000,'1045','邮件',-100,100)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(920001,'104501','邮件',-100,920000)
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex,FHTransName,FHTransType,FHKey)
  values(920001,'104501',920001,0,1,'Pelbenor.PingTai.GarneVan.dll','Pelbenor.PingTai.GarneVan.MailListForm','MailListForm')
insert into bsrightlist(FID,FName,FGroupID,FParentID) values('MailListForm_001','邮件',0,920001)
GO

-- samples: the mailbox sales@pingtai.local and two customers with mail addresses in a customer group (tgroup
-- FType 1001), all accounts of the local mail server (README "Mail server").
insert into GarneVanAdd(FID,FHMailName,FHPop,FHPopDK,FHPopAcc,FHPopMiMa,FHSMTP,FHSMTPDK)
  values(1,'sales@pingtai.local','127.0.0.1',2526,'sales','sales','127.0.0.1',2525)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(920010,'01','客户',1001,0)
insert into bscust(FID,FNo,FHName,FParentID,FHMail) values(920001,'M001','客户甲',920010,'kehu1@pingtai.local')
insert into bscust(FID,FNo,FHName,FParentID,FHMail) values(920002,'M002','客户乙',920010,'kehu2@pingtai.local')
GO
