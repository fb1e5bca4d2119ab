' Holds the fixed numeric codes the program shares for record status, payment methods, table and
' control types, database kinds, view and grid modes, and the page a call came from. Each member
' has an explicit number, so any code stored or compared elsewhere depends on these numbers
' staying as they are.
Namespace BQENUMS
'----------------------------------------------------------------
' Enums
'-----------------------------------------------------------------

' All the Enum are defined in NameSpace BQENUMS.
' Before using any enum in the code, this namespace must be imported.
' To Import Namespace use Imports keyword.

Public Enum DORVEDOR_Status
    Active = 0
    InActive = 1
    ''' <summary>
    ''' All is a third code, 2, beside the two record states rather than a state of its own.
    ''' </summary>
    All = 2
End Enum

Public Enum DORVEDOR_PayMethod
    ''' <summary>
    ''' Numbering starts at 1, so a zero value of this type matches no named payment method.
    ''' </summary>
    Check = 1
    Cash = 2
    Credit = 3
    Writeoff = 4
    Other = 5
    Debit = 6
    Credit_Card = 7
    EFT = 8
    Money_Order = 9
    UseRetainer = 10
End Enum

Public Enum DORVEDOR_TableName
    Employees = 0
    Projects = 1
    Activities = 2
    Expenses = 3
    Vendors = 4
    EmpVen = 5
    Items = 6
    ControlActivity = 7
    ControlExpenses = 8
    ControlProject = 9
End Enum

Public Enum DORVEDOR_CompTimeFrequency
    Daily = 0
    Weekly = 1
    BiWeekly = 2
    SemiMonthly = 3
    Monthly = 4
    Yearly = 5
End Enum


Public Enum DORVEDOR_EmployeeControlType
    Project = 1
    Activity = 2
    Expense = 3
End Enum

Public Enum DORVEDOR_ProjectControlType
    Employee = 1
    Activity = 2
    Expense = 3
    Project = 4
End Enum

Public Enum DORVEDOR_DataBaseType
    MSAccess = 0
    SQL = 1
    MSDE = 2
End Enum

Public Enum DORVEDOR_ViewBY
    Project = 1
    Client = 2
    Invoice = 3
End Enum

Public Enum DORVEDOR_FillGridAS
    Employee = 0
    Activity = 1
    Expense = 2
    Project = 3
End Enum

Public Enum DORVEDOR_CallingPage
    TimeCardPage = 0
    ExpenseLogPage = 1
    SimpleTimeCardPage = 2
    ProjectControl = 3
    EmployeeConrol = 4
    ''' <summary>
    ''' NotApplicable is -1, outside the 0 to 4 page codes, so it cannot match any page.
    ''' </summary>
    NotApplicable = -1
End Enum
End Namespace
