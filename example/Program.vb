''' <summary>
''' Loads the settings from ETAXNET.CONFIG in the working directory, opens the SQL Server
''' stand-in, logs a login and prints the log read back and the company name.
''' </summary>
Module Program

    Sub Main()
        Dim app As New clsMyApp
        app.LoadApp()
        SqlServerStandIn.OpenConnection(app)

        app.LogUser(app.ActionCode_DANG_NHAP, app.glbUser, "Đăng nhập", Guid.NewGuid().ToString("N").Substring(0, 8))
        Dim log As DataTable = app.SQLOpenDataTable("Select ActionCode, Username, ActionTime, SessionID From SYSACTIONLOG Order By ActionTime", "SYSACTIONLOG")
        For Each row As DataRow In log.Rows
            Console.WriteLine("{0:yyyy-MM-dd HH:mm:ss}  {1}  {2}  {3}", row("ActionTime"), row("ActionCode"), row("Username"), row("SessionID"))
        Next

        Console.WriteLine(app.Key_TenDN)
        Console.WriteLine(app.FontUnicode2Unsigned(app.Key_TenDN))
        app.glbConn.Close()
    End Sub

End Module
