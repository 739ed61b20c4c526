''' <summary>
''' The database jobs against the MariaDB stand-in (stubs/sqlserver/start), each test on emptied
''' tables, with the connection opened as a caller opens it: LoadApp, then the stand-in module.
''' </summary>
Public Class DatabaseTests
    Inherits TempFolderTest

    ''' <summary>
    ''' Settings for LoadApp: cboMDS 0, the server, database and user the tests connect with, and
    ''' txtDatabasePassword as encrypted text that OpenConnection passes to clsMaHoa.GiaiMa with
    ''' Key_MaHoa.
    ''' </summary>
    Private Const Config As String = "<Root><Login><cboMDS>0</cboMDS><DataBaseName>TVAN</DataBaseName>" &
        "<DBServerName>127.0.0.1</DBServerName><UserID>tvan</UserID><txtDatabasePassword>YTizOmguhvs=</txtDatabasePassword></Login></Root>"

    Private ReadOnly app As New clsMyApp
    ''' <summary>
    ''' Its timer starts here, so any modal dialog the code opens is recorded in Shown and closed by
    ''' its AcceptButton instead of blocking; an empty Shown means nothing was shown.
    ''' </summary>
    Private ReadOnly closer As New DialogCloser

    ''' <summary>
    ''' The order matters: LoadApp reads the config file just written, OpenConnection needs the
    ''' values LoadApp filled, and the Delete statements need the open connection.
    ''' </summary>
    Public Sub New()
        File.WriteAllText("ETAXNET.CONFIG", Config)
        app.LoadApp()
        SqlServerStandIn.OpenConnection(app)
        For Each table As String In {"SYSAPPMENU", "SYSAPPMENU_USER", "SYSAPPMENU_GROUP", "SYSAPPUSER", "SYSAPPUSERGROUP", "SYSACTIONLOG", "DtokhaiMD"}
            app.SQLExecuteSQL("Delete from " & table)
        Next
    End Sub

    Public Overrides Sub Dispose()
        closer.Dispose()
        app.glbConn.Close()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' sqlFrom is everything after From, so a Where clause can follow the table, as in
    ''' Count("SYSAPPMENU_USER" &amp; rights).
    ''' </summary>
    Private Function Count(ByVal sqlFrom As String) As Long
        Return app.SQLExecuteScalar("Select Count(*) From " & sqlFrom)
    End Function

    <Fact>
    Public Sub SQLExecuteSQL_Writes_AndSQLExecuteScalar_ReadsBack()
        app.SQLExecuteSQL("Insert into DtokhaiMD([_DtokhaiMDID], MA_HQ) Values(7, N'C34C')")
        Assert.Equal("C34C", app.SQLExecuteScalar("Select MA_HQ From DtokhaiMD Where [_DtokhaiMDID] = 7"))
        Assert.Empty(closer.Shown)
    End Sub

    <Fact>
    Public Sub SQLOpenDataSet_DataTable_DataRow_AndCheckTable_ReadRows()
        app.SQLExecuteSQL("Insert into DtokhaiMD([_DtokhaiMDID], MA_HQ) Values(1, N'C34C'), (2, N'E03E')")
        Const query As String = "Select MA_HQ From DtokhaiMD Order By [_DtokhaiMDID]"
        ' SQLOpenDataSet names its table after the second argument, SQLOpenDataTable keeps the
        ' rows in query order, and SQLOpenDataRow gives the first row, C34C, or Nothing when no
        ' row matches.
        Assert.Equal(2, app.SQLOpenDataSet(query, "DtokhaiMD").Tables("DtokhaiMD").Rows.Count)
        Assert.Equal("E03E", app.SQLOpenDataTable(query, "DtokhaiMD").Rows(1)("MA_HQ"))
        Assert.Equal("C34C", app.SQLOpenDataRow(query, "DtokhaiMD")("MA_HQ"))
        Assert.Null(app.SQLOpenDataRow("Select MA_HQ From DtokhaiMD Where [_DtokhaiMDID] = 3", "DtokhaiMD"))
        ' True for DtokhaiMD, which now has rows; False for SYSAPPUSER, which the constructor
        ' emptied.
        Assert.True(app.CheckTable("DtokhaiMD"))
        Assert.False(app.CheckTable("SYSAPPUSER"))
        Assert.Empty(closer.Shown)
    End Sub

    <Fact>
    Public Sub SQLUpdateDataset_SavesEditedRows_LastWriterWins()
        app.SQLExecuteSQL("Insert into SYSAPPMENU(MenuName, MenuCode) Values(N'Hệ thống', N'mnuHeThong')")
        Const query As String = "Select * From SYSAPPMENU"
        ' Both copies are read before either is saved; the second save still changes one row, so
        ' the later save's value is what the table keeps.
        Dim first As DataSet = app.SQLOpenDataSet(query, "SYSAPPMENU")
        Dim second As DataSet = app.SQLOpenDataSet(query, "SYSAPPMENU")
        first.Tables("SYSAPPMENU").Rows(0)("MenuName") = "Quản trị"
        Assert.Equal(1, app.SQLUpdateDataset(query, "SYSAPPMENU", first))
        second.Tables("SYSAPPMENU").Rows(0)("MenuName") = "Hệ thống chung"
        Assert.Equal(1, app.SQLUpdateDataset(query, "SYSAPPMENU", second))
        Assert.Equal("Hệ thống chung", app.SQLExecuteScalar("Select MenuName From SYSAPPMENU"))
        Assert.Empty(closer.Shown)
    End Sub

    <Fact>
    Public Sub SQLGetLastID_GivesTheIdentityOfTheLastInsert()
        app.SQLExecuteSQL("Insert into SYSAPPMENU(MenuName, MenuCode) Values(N'A', N'mnuA')")
        app.SQLExecuteSQL("Insert into SYSAPPMENU(MenuName, MenuCode) Values(N'B', N'mnuB')")
        Assert.Equal(CLng(app.SQLExecuteScalar("Select MenuID From SYSAPPMENU Where MenuCode = 'mnuB'")), app.SQLGetLastID("SYSAPPMENU"))
    End Sub

    <Fact>
    Public Sub LogUser_WritesAnActionWithTheServersTime()
        ' The single quotes in the description must be stored unchanged; ActionTime is not passed
        ' in and only has to fall within a minute of the local clock.
        app.LogUser(app.ActionCode_DANG_NHAP, "admin", "Đăng nhập của 'admin'", "S1")
        Dim row As DataRow = app.SQLOpenDataRow("Select * From SYSACTIONLOG", "SYSACTIONLOG")
        Assert.Equal("DANG_NHAP", row("ActionCode"))
        Assert.Equal("admin", row("Username"))
        Assert.Equal("Đăng nhập của 'admin'", row("Description"))
        Assert.Equal("S1", row("SessionID"))
        Assert.InRange(CDate(row("ActionTime")), Now.AddMinutes(-1), Now.AddMinutes(1))
    End Sub

    <Fact>
    Public Sub InsertMenu_StoresTheFormsMenus_AndGivesRights()
        ' Two users and one group: each stored menu should get two SYSAPPMENU_USER rows and one
        ' SYSAPPMENU_GROUP row.
        app.SQLExecuteSQL("Insert into SYSAPPUSER(UserID) Values(1), (2)")
        app.SQLExecuteSQL("Insert into SYSAPPUSERGROUP(UserGroupID) Values(10)")
        Const rights As String = " Where IsAccess = 1 And Created = 0 And Edited = 1 And Deleted = 0 And IsView = 1"
        Using frm As New Form
            Dim bar As New MenuStrip
            Dim top As New ToolStripMenuItem("Hệ thống") With {.Name = "mnuHeThong"}
            ' Tag names the parent item; insertMenu must store the parent's MenuID as ParentID,
            ' and a top item gets 0.
            Dim backup As New ToolStripMenuItem("Sao lưu") With {.Name = "mnu22SaoluuDL", .Tag = "mnuHeThong"}
            Dim daily As New ToolStripMenuItem("Hằng ngày") With {.Name = "mnuDaily", .Tag = "mnu22SaoluuDL"}
            backup.DropDownItems.Add(daily)
            top.DropDownItems.Add(backup)
            top.DropDownItems.Add(New ToolStripSeparator)
            bar.Items.Add(top)
            frm.Controls.Add(bar)
            app.insertMenu(frm)

            Dim menus As DataTable = app.SQLOpenDataTable("Select * From SYSAPPMENU Order By MenuID", "Menu")
            Assert.Equal({"mnuHeThong", "mnu22SaoluuDL", "mnuDaily"}, menus.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("MenuCode"))))
            Assert.Equal(0, menus.Rows(0)("ParentID"))
            Assert.Equal(menus.Rows(0)("MenuID"), menus.Rows(1)("ParentID"))
            Assert.Equal(menus.Rows(1)("MenuID"), menus.Rows(2)("ParentID"))
            Assert.Equal("ToolBackup", menus.Rows(1)("MenuBar"))
            ' Three menus times two users gives 6; times one group gives 3. The separator is not
            ' stored.
            Assert.Equal(6, Count("SYSAPPMENU_USER" & rights))
            Assert.Equal(3, Count("SYSAPPMENU_GROUP" & rights))

            ' A second insertMenu must update the renamed item and drop mnuDaily with its rights:
            ' two menus give 4 user rows and 2 group rows.
            backup.Text = "Sao lưu dữ liệu"
            backup.DropDownItems.Remove(daily)
            app.insertMenu(frm)
        End Using
        Assert.Equal("Sao lưu dữ liệu", app.SQLExecuteScalar("Select MenuName From SYSAPPMENU Where MenuCode = 'mnu22SaoluuDL'"))
        Assert.Equal(0, Count("SYSAPPMENU Where MenuCode = 'mnuDaily'"))
        Assert.Equal(4, Count("SYSAPPMENU_USER"))
        Assert.Equal(2, Count("SYSAPPMENU_GROUP"))
        Assert.Empty(closer.Shown)
    End Sub

    <Fact>
    Public Sub GetCucHQ_TakesTheDepartmentFromTheDeclarationOrTheCurrentOffice()
        app.SQLExecuteSQL("Insert into DtokhaiMD([_DtokhaiMDID], MA_HQ) Values(5, N'C34C')")
        ' The department is the two characters after the first of MA_HQ: C34C gives 34. With ID 0,
        ' Key_MaHQCurr E03E gives 03.
        Assert.Equal("34", app.getCucHQ(5))
        app.Key_MaHQCurr = "E03E"
        Assert.Equal("03", app.getCucHQ(0))
    End Sub

    <Fact>
    Public Sub SQLExecuteSQL_OnBadSQL_LogsAndShowsTheError_WithoutThrowing()
        ' Bad SQL must not throw: one frmErrHandle naming the table appears, and ErrorLog.txt gets
        ' a Loi SQL entry holding the statement.
        app.SQLExecuteSQL("Select * From NoSuchTable")
        Assert.Single(closer.Shown)
        Assert.StartsWith("frmErrHandle:", closer.Shown(0))
        Assert.Contains("NoSuchTable", closer.Shown(0))
        Dim log As String = File.ReadAllText(ErrorLog.LOG_FILE)
        Assert.Contains("Loi SQL", log)
        Assert.Contains("Select * From NoSuchTable", log)
    End Sub

    <Fact>
    Public Sub SQLOpenConn_SqlServerBranch_FailsHere_AndShowsTheConnectionStringWithoutThePassword()
        ' With the connection closed, SQLOpenConn's own route fails here. It returns False, clears
        ' glbIsConnnected and shows a frmMsgBox with the server, user and database parts, without
        ' Secret1, then a frmErrHandle.
        app.glbConn.Close()
        Assert.False(app.SQLOpenConn())
        Assert.False(app.glbIsConnnected)
        Assert.StartsWith("frmMsgBox:", closer.Shown(0))
        Assert.Contains("server=127.0.0.1;User ID=tvan;", closer.Shown(0))
        Assert.Contains(";database=TVAN", closer.Shown(0))
        Assert.DoesNotContain("Secret1", closer.Shown(0))
        Assert.StartsWith("frmErrHandle:", closer.Shown(1))
    End Sub

End Class
