Namespace MinoLix.Web.Presenters

    ''' <summary>
    ''' Runs queries against the site's database through the ADO.NET provider that the "Step2"
    ''' connection string names. Values are passed as parameters @p0, @p1, ... in order.
    ''' </summary>
    Friend Module Database
        Function Query(sql As String, ParamArray values() As Object) As DataTable
            Dim setting = Configuration.ConfigurationManager.ConnectionStrings("Step2")
            Dim factory = Common.DbProviderFactories.GetFactory(setting.ProviderName)
            Using connection = factory.CreateConnection()
                connection.ConnectionString = setting.ConnectionString
                connection.Open()
                Using command = connection.CreateCommand()
                    command.CommandText = sql
                    For index = 0 To values.Length - 1
                        Dim parameter = command.CreateParameter()
                        parameter.ParameterName = "@p" & index
                        parameter.Value = values(index)
                        command.Parameters.Add(parameter)
                    Next
                    Dim table As New DataTable()
                    Using reader = command.ExecuteReader()
                        table.Load(reader)
                    End Using
                    Return table
                End Using
            End Using
        End Function
    End Module

End Namespace
