Namespace BQExpenseLog

''' <summary>
''' First three members match BQENUMS.DORVEDOR_DataBaseType by number.
''' </summary>
Public Enum DataBaseType
    MSAccess = 0
    SQL = 1
    MSDE = 2
    Oracle = 3
End Enum

End Namespace
