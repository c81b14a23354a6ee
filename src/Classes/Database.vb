Namespace Passwordstate

    ''' <summary>
    ''' The application's database, reached through OLE DB as the page reaches it, with one ? parameter
    ''' for each value in turn.
    ''' </summary>
    Friend Module Database
        ''' <summary>
        ''' Values bind in order, one per ? mark, so a query that uses a value twice must pass it
        ''' twice.
        ''' </summary>
        Function Query(ByVal strQueryString As String, ByVal ParamArray values As Object()) As DataTable
            Dim myDataTable As New DataTable
            ' The table is filled while Run still holds the connection open, and it stays usable
            ' after Run closes the connection.
            Run(strQueryString, values, Sub(myCommand) Call New OleDbDataAdapter(myCommand).Fill(myDataTable))
            Return myDataTable
        End Function

        Sub Execute(ByVal strQueryString As String, ByVal ParamArray values As Object())
            Run(strQueryString, values, Sub(myCommand) myCommand.ExecuteNonQuery())
        End Sub

        Private Sub Run(ByVal strQueryString As String, ByVal values As Object(), ByVal action As Action(Of OleDbCommand))
            ' Each call gets a new connection, closed at End Using even when the action throws. No
            ' transaction spans two calls, so an insert and a follow-up read run on separate
            ' connections.
            Using myAccessConnection As New OleDbConnection("Provider=SQLNCLI11;" & System.Configuration.ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                myAccessConnection.Open()
                Using myCommand As New OleDbCommand(strQueryString, myAccessConnection)
                    For Each value As Object In values
                        myCommand.Parameters.AddWithValue("?", value)
                    Next
                    action(myCommand)
                End Using
            End Using
        End Sub
    End Module

End Namespace
