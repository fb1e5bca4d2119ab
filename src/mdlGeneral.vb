''' <summary>Security module numbers of the time and expense screens.</summary>
Public Module mdlGeneral
    Public Enum enumSecurityModuleID
        SysModuleID_TimeExpense = 8
        SysModuleID_TimeExpenseDayView = 31
    End Enum
End Module

''' <summary>Security module numbers of what a user may enter.</summary>
Public Enum S_USertraittype
    EnterTimePeriods = 8
    EnterExpenses = 10
End Enum

''' <summary>Security module numbers of the applications.</summary>
Public Enum enumApps
    Timesheet = 8
End Enum

''' <summary>The record types that files are attached to (LinkedFiles.EntryType).</summary>
Public Enum S_FileAttachment
    VendorBill = 7
End Enum

Public Module appEnum
    Public Enum FileAttachType
        PO = 6
    End Enum
End Module
