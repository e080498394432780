-- SMS queue of 029 (CalsaVan.ZenleVia): SendMsg / CustSendMsg put messages into OutBox; the SMS
-- server screen MsgSever sends the oldest row through the modem and moves it to SendedOutBox.
create table OutBox (id int identity(1,1) primary key, username varchar(100) not null default(''),
  mbno varchar(50) not null default(''), Msg varchar(1000) not null default(''), SendTime datetime not null default(getdate()))
create table SendedOutBox (id int identity(1,1) primary key, username varchar(100) not null default(''),
  mbno varchar(50) not null default(''), Msg varchar(1000) not null default(''), SendTime datetime not null default(getdate()))
go
