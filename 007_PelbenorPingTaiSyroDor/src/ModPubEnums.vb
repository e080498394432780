' Enums and delegates of the form framework that its files name and no file declared.
' Values that the database stores or compares are noted; the others only have to agree between
' the caller and the method that tests them.

''' <summary>Message event ids passed to DormeZo.Msg.SaveMsg (BsMsgTrans.FHEventID).</summary>
Public Enum TempMsg
    BillClosed = -34
    unBillClosed = -35
    BillDelete = -36
    BillUndelete = -37
End Enum

''' <summary>Message event ids of a record saved as new (-26) or modified (-24), as CSGroupBox uses them.</summary>
Public Enum ActionType
    New1 = -26
    Modify = -24
End Enum

''' <summary>SelParentID of a filter row whose value is a key, not a name to look up.</summary>
Public Enum TemplateParaType
    keyValue = 0
End Enum

''' <summary>List form kinds (BsTransaction.FType); type 5 is the report list (BillType.Rpt).</summary>
Public Enum FTypeRptType
    RptTypeType5 = -5
End Enum

''' <summary>Filter profile kinds (the FHType of the filter profile tables).</summary>
Public Enum CreateFilterTypeEnum
    Select_Type_Normal = 0
    Select_Type_Query = 1
End Enum

''' <summary>A filter template ColType beyond ColumnType: a year-month column.</summary>
Public Enum CreateFilterColTypeEnum
    IsYear_Month_Col = 16
End Enum

''' <summary>Field positions in a saved filter line "HeadText,FRe,FValue,MapName,...".</summary>
Public Enum FilterFiledEnumUser
    HeadText = 0
    FRe = 1
    FValue = 2
    MapName = 3
    ColType = 4
    SelItemCls = 5
    SelParentID = 6
    SelFieldName = 7
    FLuoJi = 8
    FKuoHao = 9
    FFanKuoHao = 10
End Enum

''' <summary>Picker kinds named in a filter row's SelItemCls; partners are picked by group.</summary>
Public Enum SelItemCls
    SelItem_Partner = -1001
End Enum

''' <summary>0 prints, 1 previews (the FType of the PrintFile methods).</summary>
Public Enum PrintType
    Print = 0
    PrintPreview = 1
End Enum

''' <summary>tgroup kinds frmGroup treats specially (stock groups expand branches).</summary>
Public Enum EunFunc
    STOCK = 1001
    MEASUREUNITGROUP = 1002
End Enum

Public Class PelbeNorMenuID
    ''' <summary>Template ids of system screens opened by id.</summary>
    Public Enum FMenuID
        FileManage = -117
    End Enum
End Class

''' <summary>DgViewCtl's toolbar event: a subscriber may cancel the built-in command.</summary>
Public Delegate Sub AEVTsItemClickedEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)

Namespace Global.Pelbenor.PingTai
    ''' <summary>Where the field editor (006 frmSelfDefAdd) was opened from; callers name it
    ''' PelbeNorPublicEnum.FromType (PelbeNorPublicEnum = Pelbenor.PingTai).</summary>
    Public Enum FromType
        BillCard = 1
        BillList = 2
        BillSelect = 3
        GridModul = 4
        Grid_EditDataset = 5
        SelMaterial = 6
        SelMaterial2 = 7
    End Enum
End Namespace
