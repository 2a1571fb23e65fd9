Imports System.Data.SqlClient
Imports ToolsFun

Namespace Global.DB.SystemData.DAT
    ''' <summary>
    ''' Reads one menu entry from sysMenu.
    ''' </summary>
    Public Class SysDataDT
        ''' <summary>The menu row of parMenuID (PK_MnuNo, mnuMode, ...) by column name; empty when there is none.</summary>
        Public Shared Function GetMenuModeDT(ByVal parMenuID As String, Optional ByVal parUserNo As String = Nothing) As SortedList
            ' Keys compare case-insensitively, so sl("pk_mnuno") finds PK_MnuNo.
            Dim sl As New SortedList(StringComparer.OrdinalIgnoreCase)
            Dim dt As DataTable = MsDbFun.GetDbTable("Select mnuNo As PK_MnuNo, mnuName, mnuMode From sysMenu Where mnuNo=@MenuID", {New SqlParameter("@MenuID", parMenuID)})
            If dt.Rows.Count > 0 Then
                For Each dc As DataColumn In dt.Columns
                    ' Only the first matching row is copied, with values stored as read, DBNull
                    ' included.
                    sl(dc.ColumnName) = dt.Rows(0)(dc)
                Next
            End If
            ' With no menu row the list comes back empty, not Nothing.
            Return sl
        End Function
    End Class
End Namespace
