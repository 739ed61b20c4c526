''' <summary>
''' Checks how clsMyApp reads and writes its settings. It covers ETAXNET.CONFIG in the working
''' directory through LoadApp and SaveThongTinDN, and registry values through RegWriteRegistry and
''' RegReadRegistry. It also covers checkFont, which reads the caption font from the current user's
''' WindowMetrics key. Registry tests put back what they change so later tests see the same state.
''' </summary>
Public Class SettingsTests
    Inherits TempFolderTest

    Private Const MetricsKey As String = "Control Panel\Desktop\WindowMetrics"

    <Fact>
    Public Sub LoadApp_CreatesConfigWithDefaults_ThenReadsAFilledOne()
        Dim app As New clsMyApp
        ' With no config file, LoadApp creates one and uses defaults, with the computer name as
        ' server and the Access file as database.
        app.LoadApp()
        Assert.True(File.Exists(Path.Combine(Folder, "ETAXNET.CONFIG")))
        Assert.Equal("TVAN", app.glbDatabaseName)
        Assert.Equal(app.glbComputerName, app.glbDatabaseServer)
        Assert.Equal("sa", app.glbDatabaseUser)
        Assert.Equal("Root", app.glbUser)
        Assert.Equal("7", app.Key_KhoangThoiGianBackup)
        Assert.Equal("1", app.Key_NhacNhoBackup)
        Assert.True(app.isAccess)
        Assert.Equal("ECUSK2NET.mdb", app.glbDatabaseFile)

        File.WriteAllText("ETAXNET.CONFIG", "<Root><HaiQuan><MaHQ>C34C</MaHQ></HaiQuan><Login><cboMDS>0</cboMDS>" &
            "<DataBaseName>ECUS</DataBaseName><DBServerName>srv</DBServerName><UserID>u1</UserID><txtFileAccess>/data/x.mdb</txtFileAccess></Login>" &
            "<UserInfo><Key_MADN>0101</Key_MADN><Key_TenDN>Công ty A</Key_TenDN></UserInfo>" &
            "<BackUp><KhoangThoiGianBackUp>3</KhoangThoiGianBackUp></BackUp></Root>")
        Dim filled As New clsMyApp
        filled.LoadApp()
        ' cboMDS 0 turns isAccess off; each filled element replaces its default.
        Assert.False(filled.isAccess)
        Assert.Equal("ECUS", filled.glbDatabaseName)
        Assert.Equal("srv", filled.glbDatabaseServer)
        Assert.Equal("u1", filled.glbDatabaseUser)
        Assert.Equal("/data/x.mdb", filled.glbDatabaseFile)
        Assert.Equal("C34C", filled.Key_MaHQCurr)
        Assert.Equal("0101", filled.Key_MADNCurr)
        Assert.Equal("Công ty A", filled.Key_TenDNCurr)
        Assert.Equal("3", filled.Key_KhoangThoiGianBackup)
    End Sub

    <Fact>
    Public Sub SaveThongTinDN_IsReadBack_AndWritesDateStartUseOnce()
        Dim app As New clsMyApp
        app.LoadApp()
        app.Key_TenDN = "Công ty B"
        app.Key_EMail = "b@example.com"
        app.SaveThongTinDN()
        ' The test moves the stored first-use date back so the next save can show whether it is
        ' kept.
        File.WriteAllText("ETAXNET.CONFIG", File.ReadAllText("ETAXNET.CONFIG").Replace(Format(Now, "dd/MM/yyyy"), "01/01/2020"))

        Dim reloaded As New clsMyApp
        reloaded.LoadApp()
        Assert.Equal("Công ty B", reloaded.Key_TenDN)
        Assert.Equal("b@example.com", reloaded.Key_EMail)
        Assert.Equal("01/01/2020", reloaded.glbDateStartUse)
        ' A second save must keep the earlier start date, so it is written only once.
        reloaded.SaveThongTinDN()
        Dim third As New clsMyApp
        third.LoadApp()
        Assert.Equal("01/01/2020", third.glbDateStartUse)
    End Sub

    <Fact>
    Public Sub RegWriteRegistry_ThenRegReadRegistry_ReadsValueBack()
        Dim app As New clsMyApp
        Assert.True(app.RegWriteRegistry(RegistryHive.CurrentUser, "login", "LastUser", "admin"))
        ' The value written must read back from the same key under a different hive and a
        ' different letter case.
        Assert.Equal("admin", app.RegReadRegistry(RegistryHive.LocalMachine, "LOGIN", "lastuser"))
        app.RegWriteRegistry(RegistryHive.CurrentUser, "login", "LastUser", "guest")
        Assert.Equal("guest", app.RegReadRegistry(RegistryHive.CurrentUser, "login", "LastUser"))
        Assert.Equal("", app.RegReadRegistry(RegistryHive.CurrentUser, "login", "Missing"))
        ' A value name starting with a digit and holding a space is refused with False.
        Assert.False(app.RegWriteRegistry(RegistryHive.CurrentUser, "login", "1st user", "x"))
    End Sub

    <Fact>
    Public Sub CheckFont_ReadsCaptionFontFromTheRegistry()
        ' Records whether Control Panel existed so the Finally block can remove only what the test
        ' added.
        Dim hadControlPanel As Boolean = Registry.CurrentUser.OpenSubKey("Control Panel") IsNot Nothing
        Dim app As New clsMyApp
        Try
            Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(MetricsKey)
                key.SetValue("CaptionFont", LogFont("Tahoma"), RegistryValueKind.Binary)
            End Using
            ' The first four bytes are -12 stored little-endian, shown as spaced hex.
            Assert.StartsWith("F4 FF FF FF 00 ", app.RegReadRegistry_Binary(RegistryHive.CurrentUser, MetricsKey, "CaptionFont"))
            app.checkFont()
            Assert.True(app.glbIsFontUnicode_FormTitle)
            Assert.False(app.glbIsFontUnicode_ToolTip)
        Finally
            If hadControlPanel Then
                Registry.CurrentUser.OpenSubKey(MetricsKey, True).DeleteValue("CaptionFont")
            Else
                Registry.CurrentUser.DeleteSubKeyTree("Control Panel")
            End If
        End Try
        app.checkFont()
        ' Once CaptionFont is removed, checkFont turns the title flag back off.
        Assert.False(app.glbIsFontUnicode_FormTitle)
    End Sub

    ''' <summary>A LOGFONT as Windows keeps it: height -12, weight 400, the face name in UTF-16.</summary>
    Private Shared Function LogFont(ByVal faceName As String) As Byte()
        ' Indexes 0 to 91 give 92 bytes. Height goes at offset 0, weight at 16 and the face name
        ' at 28, leaving the other fields zero.
        Dim bytes(91) As Byte
        BitConverter.GetBytes(-12).CopyTo(bytes, 0)
        BitConverter.GetBytes(400).CopyTo(bytes, 16)
        Text.Encoding.Unicode.GetBytes(faceName).CopyTo(bytes, 28)
        Return bytes
    End Function

End Class
