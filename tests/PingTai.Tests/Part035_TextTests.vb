' BaseFunction's text, date and filter rules that need no database.
Public Class Part035_TextTests
    <Fact>
    Public Sub GetTextNo_and_GetTextName_split_at_the_separator()
        Assert.Equal("A01", BaseFunction.GetTextNo("A01(Cash)"))
        Assert.Equal("FE", BaseFunction.GetTextNo("FE_Qty", "_"))
        Assert.Equal("Qty", BaseFunction.GetTextName("FE_Qty", "_"))
        ' Without the separator the text comes back as passed.
        Assert.Equal("Cash", BaseFunction.GetTextName("Cash"))
        ' When the separator is absent, the text comes back with its spaces kept; nothing is
        ' trimmed.
        Assert.Equal(" A01 ", BaseFunction.GetTextNo(" A01 ", "_"))
    End Sub

    <Fact>
    Public Sub GetWeekBeginEndDate_gives_the_Monday_and_Sunday_of_this_week()
        ' g_SystemTime is set to Now first, so the week that is checked against Today is the
        ' current one.
        PelbeNorEnum.g_SystemTime = Now
        ' Argument 0 gives the Monday and 1 gives the Sunday, each returned as text that CDate
        ' reads.
        Dim first As Date = CDate(BaseFunction.GetWeekBeginEndDate(0))
        Dim last As Date = CDate(BaseFunction.GetWeekBeginEndDate(1))
        Assert.Equal(DayOfWeek.Monday, first.DayOfWeek)
        Assert.Equal(DayOfWeek.Sunday, last.DayOfWeek)
        Assert.Equal(6.0, (last - first).TotalDays)
        Assert.InRange(Today, first, last)
    End Sub

    <Fact>
    Public Sub PackageFilter_turns_operators_into_FRe_codes()
        Dim ht As Hashtable = BaseFunction.PackageFilter("Qty", ">=", "5", "FEQty", 0, "", 0, "")
        ' ">=" becomes -307, "NotIn" -313 and "非空值" -315. With no logic argument, FLuoJi is And
        ' padded with two spaces on each side.
        Assert.Equal("-307", ht("FRe"))
        Assert.Equal("  And  ", ht("FLuoJi"))
        Assert.Equal("-313", BaseFunction.PackageFilter("Qty", "NotIn", "1,2", "FEQty", 0, "", 0, "")("FRe"))
        Assert.Equal("-315", BaseFunction.PackageFilter("Qty", "非空值", "", "FEQty", 0, "", 0, "")("FRe"))
        ' An operator not in the list is passed on as it is.
        Assert.Equal("like", BaseFunction.PackageFilter("Name", "like", "a%", "FHName", 0, "", 0, "", "Or")("FRe"))
    End Sub
End Class
