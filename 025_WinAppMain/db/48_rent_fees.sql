-- Rent and fee reports (028 SaTran.dll, SaTran.QueryTrans): the tables and the view their SQL reads,
-- the list templates of the ids the code tests (each report's Filter is taken over by its dialog;
-- a double click on 43 opens 33 for the row's unit, whose SQL FormLoadEnd narrows on t2.FNo), the
-- fee categories (tgroup FType 21, ids the code's fee items 7 拆墙, 18 水电, 19 物业), the waiver
-- reasons (bssubmessage; 82 is the one the code leaves out), menus and sample rows for 2026.
-- Other ids: 928000-928999 (928001 the unit lookup, tgroup FType 928001 the trade groups).
-- Fee items the SQL names: 69 卫生费 (months FEJiaoFei..FEJiaoFeiDDate, FEYingShou a month), 108 other
-- fees; fiyajin/GuanLiFei types 4 管理费, 5 管理 refund.
create table bsdangkou (FID int not null primary key, FNo varchar(50) not null default(''), FHDangHao varchar(100) not null default(''),
  FParentID int not null default(0))
create table sahetong (FID int not null primary key, FHDangKouID int not null default(0), FHChengZu varchar(100) not null default(''),
  FHQiZu datetime null, FHDaoDate datetime null, FZheRen varchar(300) not null default(''), FHLianZu varchar(100) not null default(''),
  FHShenFen varchar(50) not null default(''), FHZuJin decimal(18,2) not null default(0), FHQianKuan decimal(18,2) not null default(0))
-- receipts: the contract's key (unit, tenant, start, end), amounts, waiver; FHLianZhuID the linked units ('12、15')
create table FiShouFei (FID int not null primary key, FNo varchar(50) not null default(''), FHDate datetime null,
  FHDangKouID int not null default(0), FHChengZu varchar(100) not null default(''), FHQiZu datetime null, FHDaoDate datetime null,
  FHShenFen varchar(50) not null default(''), FHLianZu varchar(100) not null default(''), FHLianZhuID varchar(200) not null default(''),
  FHZuJin decimal(18,2) not null default(0), FHGongBen decimal(18,2) not null default(0), FHDaiShou decimal(18,2) not null default(0),
  FHShiShou decimal(18,2) not null default(0), FHMianAmount decimal(18,2) not null default(0), FHMianYuanYinID int not null default(0),
  FHRemark varchar(200) not null default(''))
create table FiShouFeiEntry (FEID int not null default(0), FEIndex int not null default(0), FEItemID int not null default(0),
  FHDangKouID int not null default(0), FEJiaoFei datetime null, FEJiaoFeiDDate datetime null, FEYingShou decimal(18,2) not null default(0),
  FEShiJiaoFei decimal(18,2) not null default(0), FEMJIne decimal(18,2) not null default(0), FEMianShouID int not null default(0))
create table FiShouYaJin (FEID int not null default(0), FEIndex int not null default(0), FEItemID int not null default(0),
  FEShouYaJin decimal(18,2) not null default(0), FETuiYaJin decimal(18,2) not null default(0))
create table fiyajin (FID int not null primary key, FHDate datetime null, FHDangKouID int not null default(0),
  FHTypeID int not null default(0), FHJinE decimal(18,2) not null default(0), FHTuiAmount decimal(18,2) not null default(0))
create table GuanLiFei (FID int not null primary key, FHDate datetime null, FHTypeID int not null default(0), FHJinE decimal(18,2) not null default(0))
-- deposits a month by category (yajinyue: the older report's)
create table yajinyue (FYear int not null, FMonth int not null, FTypeID int not null, FLAmount decimal(18,2) not null default(0),
  FChaiQiang decimal(18,2) not null default(0))
create table yajinyueEx (FYear int not null, FMonth int not null, FTypeID int not null, FLAmount decimal(18,2) not null default(0),
  FChaiQiang decimal(18,2) not null default(0))
GO
create view View_FiShouFei as select * from FiShouFei
GO

-- reports (-5), 43 the contracts and 33 the deposits of a unit (lists), 928001 the units (lookup)
insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable,FGroupType,FTreeText,FHBillTypeID,FTransPos,FTransName) values
  (1000003,'1000003',-5,1,'押金月报','押金月报','yajinyueEx',0,'',0,'SaTran.dll','SaTran.QueryTrans'),
  (45,'45',-5,1,'押金月结','押金月结','yajinyueEx',0,'',0,'SaTran.dll','SaTran.QueryTrans'),
  (47,'47',-5,1,'押金管理费明细','押金管理费明细','fiyajin',0,'',0,'SaTran.dll','SaTran.QueryTrans'),
  (1000009,'1000009',-5,1,'收费汇总','收费汇总','View_FiShouFei',0,'',0,'SaTran.dll','SaTran.QueryTrans'),
  (1000008,'1000008',-5,1,'欠费查询','欠费查询','sahetong',0,'',0,'SaTran.dll','SaTran.QueryTrans'),
  (1000007,'1000007',-5,1,'全年缴费','全年缴费','bsdangkou',0,'',0,'SaTran.dll','SaTran.QueryTrans'),
  (1000005,'1000005',-5,1,'档口欠费','档口欠费','View_FiShouFei',0,'',0,'SaTran.dll','SaTran.QueryTrans'),
  (43,'43',-2,1,'住户押金','住户','sahetong',0,'',0,'SaTran.dll','SaTran.QueryTrans'),
  (33,'33',-2,1,'押金查看','押金查看','fiyajin',0,'',0,'SaTran.dll','SaTran.QueryTrans'),
  (928001,'928001',-1,1,'档口','档口','bsdangkou',928001,'全部档口',-140,'','')
-- columns (FType, FIndex, MapName, HeadText, ColType 1 text, 2 amount, 6 date, 7 integer)
insert into BsTemplate(FType,FIndex,MapName,HeadText,ColType) select t.FID,c.* from BsTransaction t, (
  select 1 i,'FHYear' m,'年' h,7 c union all select 2,'FHMonth','月',7 union all select 3,'FHType1','拆墙押金',2
  union all select 4,'FHType2','水电押金',2 union all select 5,'FHType3','物业押金',2 union all select 6,'FHHeJi','合计',2
  union all select 7,'FHChaiQiang','拆墙款',2) c where t.FID in (1000003,45)
insert into BsTemplate(FType,FIndex,MapName,HeadText,ColType) values
  (47,1,'FHDate','月份',1),(47,2,'FHShouCaQiang','收拆墙押金',2),(47,3,'FHTuiChaiQiang','退拆墙押金',2),(47,4,'FHShouShuiDian','收水电押金',2),
  (47,5,'FHTuiShuiDian','退水电押金',2),(47,6,'FHShouWuYe','收物业押金',2),(47,7,'FHTuiWuYe','退物业押金',2),(47,8,'FHShouGuanLi','收管理费',2),
  (47,9,'FHTuiGuianLi','退管理费',2),
  (1000009,1,'FHqiJian','期间',1),(1000009,2,'FTrandNo','行业编号',1),(1000009,3,'FHTrade','行业',1),(1000009,4,'FHGongBen','工本费',2),
  (1000009,5,'FHDaiShou','代收',2),(1000009,6,'FHFHShiShou','实收租金',2),(1000009,7,'FHShiJiaoFei','其他费用',2),(1000009,8,'FHWeiSheng','卫生费',2),
  (1000009,9,'FHShuiDian','水电押金',2),(1000009,10,'FHWuYe','物业押金',2),(1000009,11,'FHCaiQiang','拆墙押金',2),
  (1000009,12,'FHShuiDianTui','退水电押金',2),(1000009,13,'FHTuiWuYe','退物业押金',2),(1000009,14,'FHTuiChaqiang','退拆墙押金',2),
  (1000009,15,'FHShouHeJi','收合计',2),(1000009,16,'FHTuiHeji','退合计',2),(1000009,17,'FHHeJi','合计',2),
  (1000008,1,'FHDangKou','档口',1),(1000008,2,'FHDangKouName','档号',1),(1000008,3,'FHTrade','行业',1),(1000008,4,'FHChengZu','承租人',1),
  (1000008,5,'FHShenFen','身份证',1),(1000008,6,'FHLianZu','联租',1),(1000008,7,'FHQiZu','起租',6),(1000008,8,'FHDaoDate','到期',6),
  (1000008,9,'FHShangCi','缴至',6),(1000008,10,'FHZujin','租金',2),(1000008,11,'FHQianKuan','欠款',2),(1000008,12,'FName','免收原因',1),
  (1000008,13,'FHWeiShouDate','未收日期',1),
  (1000007,1,'FHDangHao','档口',1),(1000007,2,'FHTrandName','行业',1),(1000007,3,'FHChengZu','承租人',1),(1000007,4,'FHZheRen','折让',1),
  (1000007,5,'FHLianZu','联租',1),
  (1000005,1,'FHDangKou','档口',1),(1000005,2,'FHDangKouName','档号',1),(1000005,3,'FHTrade','行业',1),(1000005,4,'FHChengZu','承租人',1),
  (1000005,5,'FHShenFen','身份证',1),(1000005,6,'FHLianZu','联租',1),(1000005,7,'FHQiZu','起租',6),(1000005,8,'FHDaoDate','到期',6),
  (1000005,9,'FHDate','收费日期',6),(1000005,10,'FHZujin','租金',2),(1000005,11,'FHGongBen','工本费',2),(1000005,12,'FHDaiShou','代收',2),
  (1000005,13,'FHShiShou','实收',2),(1000005,14,'FHMianAmount','免收',2),(1000005,15,'FHQianKuan','欠款',2),(1000005,16,'FHMianName','免收原因',1),
  (1000005,17,'FHRemark','备注',1),
  (928001,1,'FNo','档口',1),(928001,2,'FHDangHao','档号',1)
insert into BsTemplate(FType,FIndex,MapName,HeadText,ColType) select 1000007,5+n,'FHYueFen'+convert(varchar(2),n),convert(varchar(2),n)+'月',1
  from (select 1 n union all select 2 union all select 3 union all select 4 union all select 5 union all select 6 union all select 7
  union all select 8 union all select 9 union all select 10 union all select 11 union all select 12) m
update BsTemplate set NeedSave=0,FReadOnly=1,FDec=case when ColType=2 then 2 else 0 end where FType in (1000003,45,47,1000009,1000008,1000007,1000005)
-- 43 and 33: the unit (t1 of 43, t2 of 33) and the category (t1 of 33) are lookups
insert into BsTemplate(FType,FIndex,MapName,HeadText,ColType,NeedSave,Visible,FReadOnly,SelItemCls,SelFieldName,FDec) values
  (43,1,'FHDangKou','档口',1,0,1,1,'928001','FNo',0),(43,2,'FHDangKou_FHDangKouID','档口ID',7,1,0,1,'','FID',0),
  (43,3,'FHChengZu','承租人',1,1,1,1,'','',0),(43,4,'FHShenFen','身份证',1,1,1,1,'','',0),(43,5,'FHLianZu','联租',1,1,1,1,'','',0),
  (43,6,'FHQiZu','起租',6,1,1,1,'','',0),(43,7,'FHDaoDate','到期',6,1,1,1,'','',0),(43,8,'FHZuJin','租金',2,1,1,1,'','',2),
  (43,9,'FHQianKuan','欠款',2,1,1,1,'','',2),(43,10,'FID','内码',7,1,0,1,'','',0),
  (33,1,'FHDate','日期',6,1,1,1,'','',0),(33,2,'FHType','押金类别',1,0,1,1,'-115','FName',0),(33,3,'FHType_FHTypeID','类别ID',7,1,0,1,'','FID',0),
  (33,4,'FHDangKou','档口',1,0,1,1,'928001','FNo',0),(33,5,'FHDangKou_FHDangKouID','档口ID',7,1,0,1,'','FID',0),
  (33,6,'FHJinE','收押金',2,1,1,1,'','',2),(33,7,'FHTuiAmount','退押金',2,1,1,1,'','',2),(33,8,'FID','内码',7,1,0,1,'','',0)
update BsTemplate set FVisibleEdit=Visible where FType in (43,33,928001)
-- list toolbars: each report's Filter (its dialog; the report has no query of its own to refresh before it);
-- 43 shows its rows when opened (BsSQL FKey 1)
insert into bsbutton(FID,FHType,FHIndex,FHKey,FHName,FHInQuery) select 928400+t.n*3+b.i,t.FID,b.i,b.k,b.h,1 from
  (select 0 n,1000003 FID union all select 1,45 union all select 2,47 union all select 3,1000009 union all select 4,1000008
   union all select 5,1000007 union all select 6,1000005 union all select 7,43 union all select 8,33) t,
  (select 0 i,'Filter' k,'过滤' h union all select 1,'Reflesh','刷新' union all select 2,'Exits','退出') b
 where (b.k<>'Reflesh' or t.FID in (43,33)) and not (t.FID=33 and b.k='Filter')
insert into BsSQL(FID,FKey,FFieldName,FSQL) values(43,'1','','')
GO

-- lookups: fee categories, trade groups of the units, waiver reasons
insert into tgroup(FID,FNo,FName,FType,FParentID) values(7,'01','拆墙押金',21,0),(18,'02','水电押金',21,0),(19,'03','物业押金',21,0),
  (928011,'01','服装区',928001,0),(928012,'02','食品区',928001,0),(928020,'928020','免收原因',-105,0)
insert into bssubmessage(FID,FNo,FName,FParentID) values(82,'00','无',928020),(928021,'01','空置',928020),(928022,'02','困难',928020)

-- menus under 业务: one leaf a report, the right to open it under the leaf
insert into tgroup(FID,FNo,FName,FType,FParentID) select 100,'10','业务',-100,0 where not exists(select * from tgroup where FID=100)
insert into tgroup(FID,FNo,FName,FType,FParentID) values(928100,'1048','租赁收费',-100,100)
select * into #Menu928 from (select 1 i,1000003 T union all select 2,45 union all select 3,47 union all select 4,1000009
  union all select 5,1000008 union all select 6,1000007 union all select 7,1000005 union all select 8,43) m
insert into tgroup(FID,FNo,FName,FType,FParentID) select 928100+m.i,'1048'+right('0'+convert(varchar(2),m.i),2),t.FDescription,-100,928100
  from #Menu928 m, BsTransaction t where t.FID=m.T
insert into sysmanu(FID,FNo,FParentID,FTypeID,FHIndex) select 928200+m.i,'1048'+right('0'+convert(varchar(2),m.i),2),928100+m.i,m.T,m.i from #Menu928 m
insert into bsrightlist(FID,FName,FParentID) select convert(varchar(20),t.FID)+'_001',t.FDescription+'查看',928100+m.i from #Menu928 m, BsTransaction t where t.FID=m.T
insert into bsrightlist(FID,FName,FParentID) values('33_001','押金查看',928108)
GO

-- samples (2026): units A01-A03 (服装区), B01 (食品区); contracts of A01, A02 and B01 (张三 rents B01 with
-- A01: 联租); receipts of January to March with their fee lines and deposits; the deposit ledger,
-- management fees and the monthly deposit balances
insert into bsdangkou(FID,FNo,FHDangHao,FParentID) values(928301,'A01','服装区1号',928011),(928302,'A02','服装区2号',928011),
  (928303,'A03','服装区3号',928011),(928304,'B01','食品区1号',928012)
insert into sahetong(FID,FHDangKouID,FHChengZu,FHQiZu,FHDaoDate,FZheRen,FHLianZu,FHShenFen,FHZuJin,FHQianKuan) values
  (1,928301,'张三','2026-01-01','2026-12-31','','B01','330101198001010011',6000,0),
  (2,928302,'李四','2026-01-01','2026-12-31','空置减免','','330101198202020022',6000,4000),
  (3,928304,'张三','2026-01-01','2026-12-31','','A01','330101198001010011',3000,1500)
insert into FiShouFei(FID,FNo,FHDate,FHDangKouID,FHChengZu,FHQiZu,FHDaoDate,FHShenFen,FHLianZu,FHLianZhuID,FHZuJin,FHGongBen,FHDaiShou,FHShiShou,FHMianAmount,FHMianYuanYinID,FHRemark) values
  (1,'SF001','2026-01-05',928301,'张三','2026-01-01','2026-12-31','330101198001010011','B01','928304',6000,10,0,3000,0,82,'上半年'),
  (2,'SF002','2026-01-08',928302,'李四','2026-01-01','2026-12-31','330101198202020022','','',6000,10,20,1500,500,928021,'空置减免'),
  (3,'SF003','2026-02-10',928304,'张三','2026-01-01','2026-12-31','330101198001010011','A01','',3000,0,0,1500,0,82,''),
  (4,'SF004','2026-03-02',928301,'张三','2026-01-01','2026-12-31','330101198001010011','B01','928304',6000,0,30,3000,0,82,'下半年')
insert into FiShouFeiEntry(FEID,FEIndex,FEItemID,FHDangKouID,FEJiaoFei,FEJiaoFeiDDate,FEYingShou,FEShiJiaoFei,FEMJIne,FEMianShouID) values
  (1,1,69,928301,'2026-01-01','2026-06-30',50,300,0,0),(2,1,69,928302,'2026-01-01','2026-03-31',50,120,0,0),
  (2,2,108,928302,null,null,0,40,0,0),(2,3,69,928302,'2026-04-01','2026-04-30',50,0,50,928021),
  (3,1,69,928304,'2026-01-01','2026-06-30',40,240,0,0),(4,1,69,928301,'2026-07-01','2026-12-31',50,300,0,0)
insert into FiShouYaJin(FEID,FEIndex,FEItemID,FEShouYaJin,FETuiYaJin) values(1,1,18,500,0),(1,2,19,300,0),(2,1,7,1000,0),(3,1,19,300,0),(4,1,18,0,200)
insert into fiyajin(FID,FHDate,FHDangKouID,FHTypeID,FHJinE,FHTuiAmount) values(1,'2026-01-05',928301,18,500,0),(2,'2026-01-05',928301,19,300,0),
  (3,'2026-01-08',928302,7,1000,0),(4,'2026-02-10',928304,19,300,0),(5,'2026-03-02',928301,18,0,200),(6,'2026-03-20',928302,5,0,100)
insert into GuanLiFei(FID,FHDate,FHTypeID,FHJinE) values(1,'2026-01-31',4,200),(2,'2026-02-28',4,200),(3,'2026-03-31',4,200)
insert into yajinyueEx(FYear,FMonth,FTypeID,FLAmount,FChaiQiang) values(2026,1,7,1000,1000),(2026,1,18,500,1000),(2026,1,19,300,1000),
  (2026,2,7,1000,0),(2026,2,18,500,0),(2026,2,19,600,0),(2026,3,7,1000,0),(2026,3,18,300,0),(2026,3,19,600,0)
GO
