''' <summary>
''' Form kinds (BsTransaction.FType, values of BillType) whose menu item also gives rights on the
''' templates their lookup fields open (ManuEditTrans): bills with entry rows, list-opened and
''' tree-opened.
''' </summary>
Public Enum ManuClass
    manuclassicdoc = -4
    manuclassiconroedit = -3
End Enum
