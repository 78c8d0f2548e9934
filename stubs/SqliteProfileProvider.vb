' Stand-in profile storage: Mono's own SQLite profile provider hangs on save and SQL Server can't
' be had here. Keeps each user's profile values, serialized as ASP.NET hands them over, in the
' Profiles table of the database that the connectionStringName setting names. Only reading and
' saving a user's values are supported.
Public Class SqliteProfileProvider
    Inherits ProfileProvider

    Private connectionSetting As ConnectionStringSettings

    ''' <summary>
    ''' Kept but never used in the queries, so all applications that share the database share
    ''' profile rows; the SQL Server provider keys its rows by application.
    ''' </summary>
    Public Overrides Property ApplicationName As String

    Public Overrides Sub Initialize(name As String, config As System.Collections.Specialized.NameValueCollection)
        Me.connectionSetting = ConfigurationManager.ConnectionStrings(config("connectionStringName"))
        config.Remove("connectionStringName")
        MyBase.Initialize(name, config)
    End Sub

    Private Function OpenConnection() As System.Data.Common.DbConnection
        Dim connection = System.Data.Common.DbProviderFactories.GetFactory(Me.connectionSetting.ProviderName).CreateConnection()
        connection.ConnectionString = Me.connectionSetting.ConnectionString
        connection.Open()
        Return connection
    End Function

    Private Shared Sub AddParameter(command As System.Data.Common.DbCommand, name As String, value As Object)
        Dim parameter = command.CreateParameter()
        parameter.ParameterName = name
        parameter.Value = value
        command.Parameters.Add(parameter)
    End Sub

    Public Overrides Function GetPropertyValues(context As SettingsContext, collection As SettingsPropertyCollection) As SettingsPropertyValueCollection
        Dim values As New SettingsPropertyValueCollection()
        For Each settingsProperty As SettingsProperty In collection
            ' Mono serializes a provider-specific value (the default for the inherited profile's
            ' properties) as nothing, so such a value is kept as text.
            If settingsProperty.SerializeAs = SettingsSerializeAs.ProviderSpecific Then settingsProperty.SerializeAs = SettingsSerializeAs.String
            values.Add(New SettingsPropertyValue(settingsProperty))
        Next
        Using connection = Me.OpenConnection(), command = connection.CreateCommand()
            command.CommandText = "SELECT PropertyName, PropertyValue FROM Profiles WHERE UserName = @userName"
            AddParameter(command, "@userName", context("UserName"))
            Using reader = command.ExecuteReader()
                While reader.Read()
                    Dim value = values(reader.GetString(0))
                    If value IsNot Nothing Then
                        value.SerializedValue = reader.GetString(1)
                        value.Deserialized = False
                    End If
                End While
            End Using
        End Using
        Return values
    End Function

    Public Overrides Sub SetPropertyValues(context As SettingsContext, collection As SettingsPropertyValueCollection)
        Using connection = Me.OpenConnection()
            For Each value As SettingsPropertyValue In collection
                If value.IsDirty Then
                    Using command = connection.CreateCommand()
                        command.CommandText = "INSERT OR REPLACE INTO Profiles (UserName, PropertyName, PropertyValue) VALUES (@userName, @propertyName, @propertyValue)"
                        AddParameter(command, "@userName", context("UserName"))
                        AddParameter(command, "@propertyName", value.Name)
                        AddParameter(command, "@propertyValue", value.SerializedValue)
                        command.ExecuteNonQuery()
                    End Using
                End If
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Deleting profiles, counting inactive ones and searching profiles all throw
    ''' NotSupportedException here, whereas the SQL Server provider carries them out and returns
    ''' counts or collections.
    ''' </summary>
    Public Overrides Function DeleteProfiles(profiles As ProfileInfoCollection) As Integer
        Throw New NotSupportedException()
    End Function

    Public Overrides Function DeleteProfiles(usernames() As String) As Integer
        Throw New NotSupportedException()
    End Function

    Public Overrides Function DeleteInactiveProfiles(authenticationOption As ProfileAuthenticationOption, userInactiveSinceDate As Date) As Integer
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetNumberOfInactiveProfiles(authenticationOption As ProfileAuthenticationOption, userInactiveSinceDate As Date) As Integer
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetAllProfiles(authenticationOption As ProfileAuthenticationOption, pageIndex As Integer, pageSize As Integer, ByRef totalRecords As Integer) As ProfileInfoCollection
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetAllInactiveProfiles(authenticationOption As ProfileAuthenticationOption, userInactiveSinceDate As Date, pageIndex As Integer, pageSize As Integer, ByRef totalRecords As Integer) As ProfileInfoCollection
        Throw New NotSupportedException()
    End Function

    Public Overrides Function FindProfilesByUserName(authenticationOption As ProfileAuthenticationOption, usernameToMatch As String, pageIndex As Integer, pageSize As Integer, ByRef totalRecords As Integer) As ProfileInfoCollection
        Throw New NotSupportedException()
    End Function

    Public Overrides Function FindInactiveProfilesByUserName(authenticationOption As ProfileAuthenticationOption, usernameToMatch As String, userInactiveSinceDate As Date, pageIndex As Integer, pageSize As Integer, ByRef totalRecords As Integer) As ProfileInfoCollection
        Throw New NotSupportedException()
    End Function
End Class
