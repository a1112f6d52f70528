''' <summary>
''' Returns the shared last-built connection while it reports ShouldUseAsSame for the config;
''' otherwise builds a SharePoint or a database connection by DatabaseType and keeps that one.
''' </summary>
Friend Class DbValConnectionFactory
    Private Shared _lastConnection As IDbValConnection

    Friend Shared Function Create(config As DbValConnectionConfig) As IDbValConnection
        If _lastConnection Is Nothing OrElse Not _lastConnection.ShouldUseAsSame(config) Then
            If config.DatabaseType = modEnums.DorvolinDbType.DorvolinDbTypeSharePoint Then
                _lastConnection = New SpValConnection(config)
            Else
                _lastConnection = New DbValConnection(config)
            End If
        End If

        Return _lastConnection
    End Function
End Class
