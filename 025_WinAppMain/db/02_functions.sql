-- User functions and procedures the program calls (SQL Server 2000 style T-SQL).

-- dbo.formatdate(d): the date part of d (time 00:00:00). Reminders store and compare it as
-- "today": FHDate=dbo.formatdate(getdate()).
create function dbo.formatdate (@d datetime)
returns datetime
as
begin
  return dateadd(day, datediff(day, 0, @d), 0)
end
GO

-- dbo.f_GetPy(s): the pinyin initials of s, one capital letter per Chinese character; other
-- characters are kept, letters in upper case. It fills FHNamePingYin, which the pick lists
-- search. Each letter is found from the first character of that letter in the pinyin order of
-- the Chinese collation (GB2312 level-1 characters are sorted by pinyin).
create function dbo.f_GetPy (@s varchar(4000))
returns varchar(4000)
as
begin
  declare @i int, @n int, @c nvarchar(1), @py varchar(4000)
  set @py = ''
  set @i = 1
  set @n = len(@s)
  while @i <= @n
  begin
    set @c = substring(@s, @i, 1)
    if unicode(@c) between 19968 and 40869
      set @py = @py + case
        when @c >= N'帀' collate Chinese_PRC_CS_AS_KS_WS then 'Z'
        when @c >= N'丫' collate Chinese_PRC_CS_AS_KS_WS then 'Y'
        when @c >= N'夕' collate Chinese_PRC_CS_AS_KS_WS then 'X'
        when @c >= N'屲' collate Chinese_PRC_CS_AS_KS_WS then 'W'
        when @c >= N'他' collate Chinese_PRC_CS_AS_KS_WS then 'T'
        when @c >= N'仨' collate Chinese_PRC_CS_AS_KS_WS then 'S'
        when @c >= N'呥' collate Chinese_PRC_CS_AS_KS_WS then 'R'
        when @c >= N'七' collate Chinese_PRC_CS_AS_KS_WS then 'Q'
        when @c >= N'妑' collate Chinese_PRC_CS_AS_KS_WS then 'P'
        when @c >= N'噢' collate Chinese_PRC_CS_AS_KS_WS then 'O'
        when @c >= N'拏' collate Chinese_PRC_CS_AS_KS_WS then 'N'
        when @c >= N'嘸' collate Chinese_PRC_CS_AS_KS_WS then 'M'
        when @c >= N'垃' collate Chinese_PRC_CS_AS_KS_WS then 'L'
        when @c >= N'咔' collate Chinese_PRC_CS_AS_KS_WS then 'K'
        when @c >= N'丌' collate Chinese_PRC_CS_AS_KS_WS then 'J'
        when @c >= N'铪' collate Chinese_PRC_CS_AS_KS_WS then 'H'
        when @c >= N'旮' collate Chinese_PRC_CS_AS_KS_WS then 'G'
        when @c >= N'发' collate Chinese_PRC_CS_AS_KS_WS then 'F'
        when @c >= N'妸' collate Chinese_PRC_CS_AS_KS_WS then 'E'
        when @c >= N'咑' collate Chinese_PRC_CS_AS_KS_WS then 'D'
        when @c >= N'嚓' collate Chinese_PRC_CS_AS_KS_WS then 'C'
        when @c >= N'八' collate Chinese_PRC_CS_AS_KS_WS then 'B'
        else 'A' end
    else
      set @py = @py + upper(@c)
    set @i = @i + 1
  end
  return @py
end
GO

-- PelbeNor_BranchExpand: rebuilds PelbeNorBranch as the closure of the tgroup trees: one row
-- (FHPBranchID, FHBarnchID) for every group and each of its descendants, the group itself
-- included. Callers run it after adding or moving groups (branch/store and user groups); the
-- branch filters read "FHBranchID in (select fhbarnchid from PelbeNorBranch where
-- fhpbranchid=<branch>)".
create procedure PelbeNor_BranchExpand
as
begin
  set nocount on
  delete from PelbeNorBranch
  insert into PelbeNorBranch(FHPBranchID, FHBarnchID) select FID, FID from tgroup
  while exists(select * from PelbeNorBranch a, tgroup b where b.FParentID = a.FHBarnchID and b.FParentID <> 0
    and not exists(select * from PelbeNorBranch c where c.FHPBranchID = a.FHPBranchID and c.FHBarnchID = b.FID))
  begin
    insert into PelbeNorBranch(FHPBranchID, FHBarnchID)
    select distinct a.FHPBranchID, b.FID from PelbeNorBranch a, tgroup b where b.FParentID = a.FHBarnchID and b.FParentID <> 0
      and not exists(select * from PelbeNorBranch c where c.FHPBranchID = a.FHPBranchID and c.FHBarnchID = b.FID)
  end
  set nocount off
end
GO
