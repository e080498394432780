Imports System.Reflection
Imports FlowCtl

''' <summary>
''' 015 FlowCtl: the flow designer opened from the show control, and clicks on the tiles shown.
''' The tiles live in the show control's collection; LoadFromDB and the designer's 保存 use the
''' SQL Server stand-in (t_subFunc).
''' </summary>
<Collection("Database")>
Public Class Part015_FlowTests
    ''' <summary>
    ''' The fixture's connection string is stored globally, so the BaseFunction calls here and the
    ''' LoadFromDB argument use the test database.
    ''' </summary>
    Public Sub New(db As DatabaseFixture)
        PelbeNorEnum.g_ConnString = db.ConnString
    End Sub

    ' Opens the designer from the show control as frmFlowChar's button does, runs work on it
    ' once it is up, and closes it.
    Private Shared Sub InDesigner(show As FlowShow, work As Action(Of Form))
        Dim failure As Exception = Nothing
        Dim t As New Timer With {.Interval = 50}
        ' The tick stops itself first so that work runs only once; it must fire while ShowDesinger
        ' is still showing the designer, because First finds the open FlowDesinger.
        AddHandler t.Tick, Sub()
                               t.Stop()
                               Dim f As Form = Application.OpenForms.OfType(Of FlowDesinger)().First()
                               Try
                                   work(f)
                               Catch ex As Exception
                                   failure = ex
                               Finally
                                   ' Closing in Finally ends the designer even when work throws,
                                   ' so ShowDesinger returns and the failure can be rethrown with
                                   ' the designer's exception inside it.
                                   f.Close()
                               End Try
                           End Sub
        t.Start()
        show.ShowDesinger()
        t.Dispose()
        If failure IsNot Nothing Then Throw New Exception("in the designer", failure)
    End Sub

    Private Shared Function Find(f As Form, name As String) As Control
        Return f.Controls.Find(name, True)(0)
    End Function

    Private Shared Sub Press(f As Form, item As String)
        CType(Find(f, "tool"), ToolStrip).Items(item).PerformClick()
    End Sub

    ''' <summary>
    ''' The property grid holds the designer's current tile, so this returns the tile just added or
    ''' clicked.
    ''' </summary>
    Private Shared Function Selected(f As Form) As SubFunc
        Return CType(CType(Find(f, "grid"), PropertyGrid).SelectedObject, SubFunc)
    End Function

    <Fact>
    Public Sub Designer_adds_a_tile_and_drags_it_and_the_show_control_holds_it()
        Dim show As New FlowShow()
        Dim tile As SubFunc = Nothing
        InDesigner(show, Sub(f)
                             Press(f, "tlbAdd")
                             Dim pic As Control = Find(f, "picFlow")
                             ' A new tile starts at (20,20,160,20). A drag from (30,25) to (60,65)
                             ' moves it by (30,40) to (50,60) without changing its size, which
                             ' matches the asserted rectangle.
                             Mouse(pic, "OnMouseDown", 30, 25)
                             Mouse(pic, "OnMouseMove", 60, 65)
                             Mouse(pic, "OnMouseUp", 60, 65)
                             tile = Selected(f)
                         End Sub)
        Assert.Equal("功能名称", tile.Name)
        Assert.Equal(New Rectangle(50, 60, 160, 20), tile.Rect)

        ' The tile is in the show control's own data: a click on its new place finds it.
        Dim clicked As SubFunc = Nothing
        AddHandler show.SubFuncClickEvent, Sub(s, e) clicked = e.subFunc
        ' (100,70) lies inside the moved tile, since 50 ≤ 100 < 210 and 60 ≤ 70 < 80, so the show
        ' control reports that same object.
        Mouse(show, "OnMouseClick", 100, 70)
        Assert.Same(tile, clicked)
    End Sub

    <Fact>
    Public Sub Show_control_raises_SubFuncClick_with_the_tiles_MenuID_and_nothing_off_the_tiles()
        Dim show As New FlowShow()
        Dim tile As SubFunc = Nothing
        InDesigner(show, Sub(f)
                             Press(f, "tlbAdd")
                             tile = Selected(f)
                         End Sub)
        ' MenuID is set on the tile object after the designer closes, and the click event passes
        ' that same object back.
        tile.MenuID = 1201

        Dim menuIDs As New List(Of Integer)
        Dim headClicks As Integer = 0
        AddHandler show.SubFuncClickEvent, Sub(s, e) menuIDs.Add(e.subFunc.MenuID)
        AddHandler show.AEvHeadLabelClick, Sub(s As Object, e As EventArgs, ByRef cancel As Boolean) headClicks += 1
        ' (300,200) is outside the tile at (20,20,160,20), so no SubFuncClick is raised there.
        Mouse(show, "OnMouseClick", 300, 200)
        Assert.Empty(menuIDs)
        Mouse(show, "OnMouseMove", 25, 25)
        Assert.Equal(Cursors.Hand, show.Cursor)
        Mouse(show, "OnMouseClick", 25, 25)
        Assert.Equal(New Integer() {1201}, menuIDs.ToArray())
        ' Only one head-label click is counted across both clicks, alongside the one SubFuncClick
        ' on the tile.
        Assert.Equal(1, headClicks)
    End Sub

    <Fact>
    Public Sub Resizing_by_a_size_dot_never_shrinks_a_tile_to_8_pixels_or_less()
        Dim show As New FlowShow()
        Dim tile As SubFunc = Nothing
        InDesigner(show, Sub(f)
                             Press(f, "tlbAdd")
                             Dim pic As Control = Find(f, "picFlow")
                             Mouse(pic, "OnMouseDown", 30, 25)   ' select: dots around (20,20,160,20)
                             Mouse(pic, "OnMouseUp", 30, 25)
                             Mouse(pic, "OnMouseMove", 96, 45)   ' hover dot 4 (bottom middle)
                             Mouse(pic, "OnMouseDown", 96, 45)   ' press inside the tile's margin: the tile wins
                             Mouse(pic, "OnMouseMove", 96, 38)   ' height 20-7 = 13 is allowed
                             Mouse(pic, "OnMouseMove", 96, 30)   ' height 13-8 = 5 is refused
                             Mouse(pic, "OnMouseUp", 96, 30)
                             tile = Selected(f)
                         End Sub)
        ' Left, top and width are unchanged. The refused step leaves the height at 13 instead of
        ' setting it to a minimum.
        Assert.Equal(New Rectangle(20, 20, 160, 13), tile.Rect)
    End Sub

    <Fact>
    Public Sub Bring_forward_moves_the_selected_tile_last_and_renumbers_from_0()
        Dim show As New FlowShow()
        Dim a As SubFunc = Nothing, b As SubFunc = Nothing
        InDesigner(show, Sub(f)
                             Press(f, "tlbAdd")
                             a = Selected(f)
                             Press(f, "tlbAdd")
                             b = Selected(f)
                             ' Moving b down to y 100 keeps it clear of a, so the press at (30,25)
                             ' selects only a before bring forward.
                             b.Rect = New Rectangle(20, 100, 160, 20)
                             Dim pic As Control = Find(f, "picFlow")
                             Mouse(pic, "OnMouseDown", 30, 25)
                             Mouse(pic, "OnMouseUp", 30, 25)
                             Press(f, "toolBefore")
                         End Sub)
        ' a, the selected tile, moves to the end of the order, and the indices are renumbered from
        ' 0, so b becomes 0 and a becomes 1.
        Assert.Equal(New Integer() {0, 1}, {b.index, a.index})
    End Sub

    <Fact>
    Public Sub Saving_a_moved_tile_keeps_the_stored_order_of_the_group()
        ' The delete comes first so the test can run again. The group gets two tiles at tops 20
        ' and 100 with FIndex 1 and 2.
        BaseFunction.ExecNoReturn("delete from t_subFunc where FGroupID=991501" & vbCrLf &
            "insert into t_subFunc(FID,FName,FLeft,FTop,FWidth,FHeight,FFontName,FFontSize,FGroupID,FIndex) values(newid(),'下单',20,20,160,20,'宋体',10,991501,1)" & vbCrLf &
            "insert into t_subFunc(FID,FName,FLeft,FTop,FWidth,FHeight,FFontName,FFontSize,FGroupID,FIndex) values(newid(),'发货',20,100,160,20,'宋体',10,991501,2)")
        Dim show As New FlowShow()
        show.LoadFromDB(PelbeNorEnum.g_ConnString, 991501)
        InDesigner(show, Sub(f)
                             Dim pic As Control = Find(f, "picFlow")
                             ' The press at (30,105) hits 发货 at (20,100). Dragging by (30,40)
                             ' moves it to top 140.
                             Mouse(pic, "OnMouseDown", 30, 105)
                             Mouse(pic, "OnMouseMove", 60, 145)
                             Mouse(pic, "OnMouseUp", 60, 145)
                             Press(f, "toolSave")
                         End Sub)
        ' Both tiles are saved (selecting one marks it too): the moved one at its new place, each in its stored order.
        Dim saved = BaseFunction.GetDataTable("select FIndex,FTop from t_subFunc where FGroupID=991501 order by FTop").Rows.Cast(Of DataRow)()
        ' Ordered by FTop, 下单 (20) and then 发货 (140) keep FIndex 1 and 2, so saving does not
        ' renumber them from 0 the way bring forward does.
        Assert.Equal({1, 2}, saved.Select(Function(r) CInt(r("FIndex"))).ToArray())
        Assert.Equal(140, CInt(saved.Last()("FTop")))
    End Sub
End Class
