' Repoints every database connection in a Crystal Reports document at the SQL Server named in
' session state, using the in-process Report Application Server object model. For each connection
' the report already has, it snapshots the connection and rewrites its logon property bag (server,
' catalog, provider, timeouts, authentication). It then updates the connection's database and
' server attributes and has the database controller swap the snapshot for the edited connection.
' The session keys gs_ServerName, gs_InitialCatalog and UseWinAuth, plus gs_saUID and gs_saPWD for
' SQL logon, are read for every connection.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportAppServer.ClientDoc
Imports CrystalDecisions.ReportAppServer.Controllers
Imports CrystalDecisions.ReportAppServer.DataDefModel
Imports CrystalDecisions.ReportAppServer.ReportDefModel

Partial Public Class Report_View
    Inherits System.Web.UI.Page

    Public Sub Use_in_proc_RAS(ByRef m_crNetDoc As ReportDocument, ByRef fs_ArchiveConnectString As String)
        Dim cri_Fields As New Fields
        Dim cri_Connections As New ConnectionInfos
        Dim cri_connection As New ConnectionInfo
        Dim cri_NewCon As New ConnectionInfo
        Dim cri_Properties As New PropertyBag
        Dim c_IClientDoc As ISCDReportClientDocument

        ' The RAS client document behind the engine's ReportDocument supplies the database and
        ' data definition controllers used below.
        c_IClientDoc = m_crNetDoc.ReportClientDocument

        ' Passing Nothing asks for the connections of the whole report; if it has none, the loop
        ' body never runs.
        Dim cri_CurrentCons As ConnectionInfos = DirectCast(c_IClientDoc.DatabaseController, ISCRDatabaseController).GetConnectionInfos(Nothing)

        For i As Short = 0 To DirectCast(cri_CurrentCons, ISCRConnectionInfos).Count - 1
            cri_connection = DirectCast(cri_CurrentCons, ISCRConnectionInfos)(i)
            ' Deep copy taken before any edits, so cri_NewCon keeps the connection as it was and
            ' later changes to the live connection do not reach it.
            DirectCast(DirectCast(cri_CurrentCons, ISCRConnectionInfos)(i), ISCRConnectionInfo).CopyTo(cri_NewCon, True)
            cri_Properties = DirectCast(DirectCast(DirectCast(cri_connection, ISCRConnectionInfo).Attributes, ISCRPropertyBag).ObjectValue("QE_LogonProperties"), PropertyBag)
            ' Placeholder values only; the With block below assigns the real value for each of
            ' these keys.
            DirectCast(cri_Properties, ISCRPropertyBag).Add("Connect Timeout", "0")
            DirectCast(cri_Properties, ISCRPropertyBag).Add("General Timeout", "0")
            DirectCast(cri_Properties, ISCRPropertyBag).Add("Initial Catalog", "0")
            DirectCast(cri_Properties, ISCRPropertyBag).Add("Integrated Security", "0")
            DirectCast(cri_Properties, ISCRPropertyBag).Add("Tag with column collation when possible", "0")
            DirectCast(cri_Properties, ISCRPropertyBag).Add("Use Encryption for Data", "0")
            DirectCast(cri_Properties, ISCRPropertyBag).Remove("Database Type")
            With DirectCast(cri_Properties, ISCRPropertyBag)
                .Item("Data Source") = Session("gs_ServerName")
                .Item("Locale Identifier") = "1033"
                .Item("OLE DB Services") = "-5"
                .Item("Provider") = "SQLOLEDB"
                .Item("Connect Timeout") = "15"
                .Item("General Timeout") = "0"
                ' An empty archive string keeps the live catalog; any other value appends ARK, so
                ' catalog Sales becomes SalesARK. The same rule is repeated for QE_DatabaseName so
                ' both settings agree.
                If fs_ArchiveConnectString = "" Then
                    .Item("Initial Catalog") = Session("gs_InitialCatalog")
                Else
                    .Item("Initial Catalog") = Session("gs_InitialCatalog") & "ARK"
                End If
                ' UseWinAuth 0 means SQL Server logon; any other value turns on integrated
                ' security, and the user name and password are set only in the 0 case.
                If Session("UseWinAuth") = 0 Then
                    .Item("Integrated Security") = "0"
                Else
                    .Item("Integrated Security") = "1"
                End If
                .Item("Tag with column collation when possible") = "0"
                .Item("Use Encryption for Data") = "0"
            End With
            With DirectCast(DirectCast(DirectCast(cri_CurrentCons, ISCRConnectionInfos)(i), ISCRConnectionInfo).Attributes, ISCRPropertyBag)
                If fs_ArchiveConnectString = "" Then
                    .Item("QE_DatabaseName") = Session("gs_InitialCatalog")
                Else
                    .Item("QE_DatabaseName") = Session("gs_InitialCatalog") & "ARK"
                End If
                .Item("QE_ServerDescription") = Session("gs_ServerName")
            End With
            If Session("UseWinAuth") = 0 Then
                DirectCast(DirectCast(cri_CurrentCons, ISCRConnectionInfos)(i), ISCRConnectionInfo).UserName = CStr(Session("gs_saUID"))
                DirectCast(DirectCast(cri_CurrentCons, ISCRConnectionInfos)(i), ISCRConnectionInfo).Password = CStr(Session("gs_saPWD"))
            End If
            ' Writes the edited bag back into the connection's attributes so the new logon values
            ' travel with it into the replacement.
            DirectCast(DirectCast(cri_connection, ISCRConnectionInfo).Attributes, ISCRPropertyBag).ObjectValue("QE_LogonProperties") = cri_Properties
            DirectCast(cri_Connections, ISCRConnectionInfos).Add(cri_connection)
            DirectCast(cri_Connections, ISCRConnectionInfos).Item(i) = cri_connection
            cri_Connections = cri_CurrentCons
            cri_connection = DirectCast(cri_Connections, ISCRConnectionInfos)(i)
            cri_Fields = DirectCast(DirectCast(c_IClientDoc.DataDefController, ISCRDataDefController).DataDefinition, ISCRDataDefinition).ParameterFields
            ' The pre-edit copy is passed as the connection to replace and the edited connection
            ' as its replacement, together with the report's parameter fields; the last argument
            ' is passed as 4.
            DirectCast(c_IClientDoc.DatabaseController, ISCRDatabaseController).ReplaceConnection(cri_NewCon, cri_connection, cri_Fields, 4)
        Next
    End Sub ' Internal subroutine to set RAS Connection 

End Class
