''' <summary>
''' Template ids the help hook compares with its form's m_TempID: 帮助 is the help-entry form
''' (BaseTreeDgTab) of 025_WinAppMain/db/44_projects_receipts_help.sql.
''' </summary>
Public Enum EnumCSTemplet
    帮助 = 919001
End Enum
