Namespace Passwordstate

    Public Class Common
        ''' <summary>
        ''' A session that lacks the signed-in user gets it, with the system settings under their own names
        ''' (InactivityTimeout, ADSyncAutoAddUsers, AddPrivatePasswordList, AddSharedPasswordList).
        ''' </summary>
        Public Shared Sub QuerySessionStatus(ByVal strPage As String)
            Dim session As SessionState.HttpSessionState = HttpContext.Current.Session
            ' Only a session's first request loads these values, so a settings change reaches only
            ' sessions begun afterwards.
            If session("UserID") Is Nothing Then
                session("UserID") = HttpContext.Current.Request.ServerVariables("LOGON_USER")
                For Each myRow As DataRow In Query("SELECT * FROM [SystemSettings]").Rows
                    For Each column As DataColumn In myRow.Table.Columns
                        ' Each column becomes a session key. With several rows the last row's
                        ' values stand, and with none only UserID is set.
                        session(column.ColumnName) = myRow(column)
                    Next
                Next
            End If
        End Sub

        Public Shared Function ReturnCSSStyling() As String
            Return "<style type=""text/css"">body { font-family: Arial, Helvetica, sans-serif; font-size: 12px; }</style>"
        End Function

        Public Shared Function GetCurrentDateTime() As DateTime
            Return DateTime.Now
        End Function

        Public Shared Function QueryValueExistsInDataTable(ByVal myDataTable As DataTable, ByVal strColumn As String, ByVal strValue As String) As Boolean
            ' String forms are compared exactly, case included. A DBNull cell reads as "", so a
            ' strValue of "" matches empty cells, and a column name not in the table throws.
            Return myDataTable.AsEnumerable().Any(Function(myRow) myRow(strColumn).ToString() = strValue)
        End Function
    End Class

End Namespace
