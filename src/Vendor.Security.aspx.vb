' Decides for each user which vendor operations the page allows, and applies that to its command
' buttons and links. fp_GetVendorSecurity first sets every permission flag in session to True.
' When security is switched on, it then overwrites those flags from a pipe-separated settings
' string, and it stops the response if reading is denied. fp_ImplementVendorSecurity reads the
' same session flags to enable or disable commands, so it must run after they are set.
' fp_GetEmployeeSettings separately loads the sort order, the record limit and the status-filter
' choice from stored settings.
Imports System.Data.OleDb

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web.UI

Partial Public Class Vendor_Vendor
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    '''<summary>
    '''Profile property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            ' Shadows replaces the base Profile with a typed one; the cast requires the context
            ' profile to be a DefaultProfile.
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

<System.Diagnostics.DebuggerStepThrough()> _
Private Sub InitializeComponent()

    End Sub


    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

#Region "Security"
    Private Sub fp_GetVendorSecurity(ByVal UID As String)
        ' Dim with (5) gives six slots, indexes 0 to 5; each slot holds 1 for allowed or 0 for
        ' denied.
        Dim sUserSettingsArray(5) As Byte
        Dim sSettingsValue As String
        Dim iLoopCount, iSettingsArrayLoc As Short

        ' Because all defaults are allowed, nothing below changes these flags when gb_SecurityOn
        ' is not True.
        Session("AllowRead_Vendor") = True
        Session("AllowUpdate_Vendor") = True
        Session("AllowDelete_Vendor") = True
        Session("AllowAddNew_Vendor") = True
        Session("AllowReadUpdateDel_For_Emp") = True

        'Initializing array with all off!
        For iLoopCount = 0 To (sUserSettingsArray.Length - 1)
            ' Starting every slot at 1 means any slot the settings string does not reach stays
            ' allowed.
            sUserSettingsArray(iLoopCount) = CByte("1")
        Next iLoopCount

        If Session("gb_SecurityOn") = True Then
            'Get employee code page redirect security settings
            sSettingsValue = GeneralProcedures.gf_GetSecuritySettings(29, UID, Session("cnGlobal"), True)
            'Protection incase of corruption of security settings
            sSettingsValue = sSettingsValue.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' The Replace chain above fills empty entries with 1; a leading pipe then means the
            ' string is wrapped, so "|1|0|1|" becomes "1|0|1" by dropping its first and last
            ' characters.
            If Left(sSettingsValue, 1) = "|" Then
                sSettingsValue = Mid(sSettingsValue, 2, sSettingsValue.Length - 2)
            End If
            Try
                ' Values are single characters at even positions; for example, "1|0|1|1|0" reads
                ' indexes 0, 2, 4, 6 and 8 into slots 0 to 4 as 1, 0, 1, 1, 0.
                For iLoopCount = 0 To (Len(Trim(sSettingsValue)) - 1) Step 2
                    Try
                        ' Resetting the slot to 1 first means a non-digit character, which makes
                        ' CByte fail, leaves it allowed; an index past slot 5 is swallowed by
                        ' these Catch blocks.
                        sUserSettingsArray(iSettingsArrayLoc) = CByte("1")
                    Catch
                    End Try
                    Try
                        sUserSettingsArray(iSettingsArrayLoc) = CByte(sSettingsValue.Substring(iLoopCount, 1))
                    Catch
                    End Try
                    iSettingsArrayLoc += 1
                Next iLoopCount
            Catch ex As Exception

            End Try

            ' Only slot 0 governs read access; a 0 there writes a denial message, and Response.End
            ' stops the page.
            If sUserSettingsArray(0) = 0 Then Session("AllowRead_Vendor") = False
            If Session("AllowRead_Vendor") = False Then
                MaintainScrollPositionOnPostBack = False
                Response.Write("<center><font face=Arial><b>You don't have Web Suite permissions to access this page<br>Please contact your System Administrator.<br>Thank You!")
                Response.End()
            End If

            ' Slots 1 to 4 map to update, delete, add-new and the employee flag; only a 0 denies,
            ' and any other byte keeps the True default.
            If sUserSettingsArray(1) = 0 Then Session("AllowUpdate_Vendor") = False     'AllowUpdate
            If sUserSettingsArray(2) = 0 Then Session("AllowDelete_Vendor") = False     'AllowDelete
            If sUserSettingsArray(3) = 0 Then Session("AllowAddNew_Vendor") = False     'AllowAddNew
            If sUserSettingsArray(4) = 0 Then Session("AllowReadUpdateDel_For_Emp") = False     'AllowReadUpdateDel_For_Emp

        End If

    End Sub

    Private Sub fp_ImplementVendorSecurity()
        'Implement security
        cmdNew.Enabled = Session("AllowAddNew_Vendor")
        lnkNew.Enabled = Session("AllowAddNew_Vendor")
        cmdSave.Enabled = Session("AllowAddNew_Vendor")
        lnkSave.Enabled = Session("AllowAddNew_Vendor")
        cmdClone.Enabled = Session("AllowAddNew_Vendor")
        lnkClone.Enabled = Session("AllowAddNew_Vendor")

        cmdDelete.Enabled = Session("AllowDelete_Vendor")
        lnkDelete.Enabled = Session("AllowDelete_Vendor")

        cmdUpdate.Enabled = Session("AllowUpdate_Vendor")
        lnkUpdate.Enabled = Session("AllowUpdate_Vendor")
    End Sub

    Private Sub fp_GetEmployeeSettings()
        'Get employee order by setting
        Session("fs_EmpOrderBy") = "ORDER BY " & GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "EMP_GRID_SORTFLD", "EmployeeID", True, Session("gs_UserID").ToUpper)
        'Get maximum record setting
        fs_MaxRecords = GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")
        'Get gird employee status settings
        chk_Status.Checked = GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "SHOW_ACTIVE_VENDOR", "0", True, Session("gs_UserID").ToUpper)
    End Sub
#End Region

End Class
