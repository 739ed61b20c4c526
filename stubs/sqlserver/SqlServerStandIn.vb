Imports System.Data.Common
Imports MySqlConnector
''' <summary>
''' Stand-in for SQLOpenConn's SQL Server branch: opens the MariaDB stand-in that
''' stubs/sqlserver/start runs, with the server, database, user and decrypted password that
''' LoadApp read from the settings, and sets the connection and the shared command, data adapter
''' and command builder that clsMyApp's SQL helpers use.
''' </summary>
Public Module SqlServerStandIn

    Public Sub OpenConnection(ByVal app As clsMyApp)
        Dim factory As DbProviderFactory = MySqlConnectorFactory.Instance
        Dim connstr As New MySqlConnectionStringBuilder
        connstr.Server = app.glbDatabaseServer
        connstr.Database = app.glbDatabaseName
        connstr.UserID = app.glbDatabaseUser
        connstr.Password = clsMaHoa.GiaiMa(app.glbDatabasePassword, app.Key_MaHoa)
        app.glbConn = factory.CreateConnection()
        app.glbConn.ConnectionString = connstr.ConnectionString
        app.glbConn.Open()
        app.glbIsConnnected = True
        app.glbCommand = app.glbConn.CreateCommand()
        app.glbDataAdapter = factory.CreateDataAdapter()
        app.glbBuilder = factory.CreateCommandBuilder()
    End Sub

End Module
