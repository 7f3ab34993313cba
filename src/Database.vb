Namespace Passwordstate

    Public Class Common

        ' Returns the styling stored in SystemSettings as a style block for a page's head
        Public Shared Function ReturnCSSStyling() As String

            ' The stored styling goes between the tags unchanged; if SystemSettings has no row,
            ' ExecuteScalar returns Nothing and & treats it as an empty string, which gives an
            ' empty style block.
            Return "<style type=""text/css"">" & ExecuteScalar("SELECT CSSStyling FROM SystemSettings") & "</style>"

        End Function

        ' Runs one statement on the database that the connection string "Database" names; values are passed as @p0, @p1, ...
        Friend Shared Function ExecuteScalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object

            ' The provider comes from the entry's providerName, so the same code runs against
            ' whichever ADO.NET provider the configuration names.
            Dim settings As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("Database")

            Using conn As DbConnection = DbProviderFactories.GetFactory(settings.ProviderName).CreateConnection()
                conn.ConnectionString = settings.ConnectionString
                conn.Open()
                Dim cmd As DbCommand = conn.CreateCommand()
                cmd.CommandText = sql
                ' Value i is named @p plus i, so sql must refer to values(0) as @p0 and so on;
                ' with no values, no parameters are added.
                For i As Integer = 0 To values.Length - 1
                    Dim param As DbParameter = cmd.CreateParameter()
                    param.ParameterName = "@p" & i
                    param.Value = values(i)
                    cmd.Parameters.Add(param)
                Next
                Return cmd.ExecuteScalar()
            End Using

        End Function

    End Class

    Public Class User

        Public Shared Sub UpdateMenuPinnedStatus(ByVal UserID As String, ByVal MenuPinned As String)

            ' MenuPinned binds @p0 and UserID binds @p1, the reverse of this method's argument
            ' order.
            Common.ExecuteScalar("UPDATE UserAccounts SET MenuPinned = @p0 WHERE UserID = @p1", MenuPinned, UserID)

        End Sub

        Public Shared Sub UpdateSelectedNavTab(ByVal SelectedNavTab As String, ByVal UserID As String)

            Common.ExecuteScalar("UPDATE UserAccounts SET SelectedNavTab = @p0 WHERE UserID = @p1", SelectedNavTab, UserID)

        End Sub

    End Class

End Namespace
