''' <summary>
''' Checks clsMyApp's stand-alone helpers, each test in its own temp folder. They cover null and
''' empty values, SQL quoting, and Vietnamese text in Unicode, TCVN3 and unsigned form. They also
''' cover date parsing, XML value formatting, starting and killing a process, and waiting.
''' </summary>
Public Class HelperTests
    Inherits TempFolderTest

    Private ReadOnly app As New clsMyApp

    <Fact>
    Public Sub ValueHelpers_ReplaceNullAndEmpty_AndDoubleQuotes()
        Assert.Equal("", app.checkNullString(DBNull.Value))
        Assert.Equal("abc", app.checkNullString("abc"))
        Assert.Equal("0", app.checkNullNumber(DBNull.Value))
        Assert.Equal("12", app.checkNullNumber(12))
        Assert.Equal("TVAN", app.checkEmtySetDefault("", "TVAN"))
        Assert.Equal("TVAN", app.checkEmtySetDefault(DBNull.Value, "TVAN"))
        ' Only an empty string or DBNull takes the default; a single space is kept.
        Assert.Equal(" ", app.checkEmtySetDefault(" ", "TVAN"))
        ' Each single quote is doubled for use inside a SQL literal.
        Assert.Equal("it''s", app.SQLStdString("it's"))
    End Sub

    <Fact>
    Public Sub VietnameseText_ConvertsBetweenUnicodeTCVN3AndUnsigned()
        Dim tcvn As String = app.FontUnicode2TCVN("Hà Nội")
        Assert.Equal("Hµ Néi", tcvn)
        Assert.Equal("Hà Nội", app.FontTCVN2Unicode(tcvn))
        ' Text with no TCVN3 characters passes through unchanged.
        Assert.Equal("Ha Noi 2011", app.FontTCVN2Unicode("Ha Noi 2011"))
        Assert.Equal("Ha Noi", app.FontUnicode2Unsigned("Hà Nội"))
        ' Both Đ and the look-alike Ð become D; Ự becomes U and Ỵ becomes Y.
        Assert.Equal("UYDD", app.FontUnicode2Unsigned("ỰỴĐÐ"))
    End Sub

    <Fact>
    Public Sub Dates_AreTakenApartByTheirFormat()
        ' The time part is dropped. In the second format, mm is read as the month.
        Assert.Equal(New Date(2011, 5, 15), app.StringToDate("2011-05-15 10:20:30", clsMyApp.MsgDateFormat))
        Assert.Equal(New Date(2011, 5, 15), app.StringToDate("15/05/2011", "dd/mm/yyyy"))
        ' No zero padding is added: 5/3/2011 gives 2011-3-5.
        Assert.Equal("2011-3-5", app.StrDateDDMMYYYYToStrDateYYYYMMDD("5/3/2011"))
    End Sub

    <Fact>
    Public Sub XMLData_FormatsEachDataType()
        ' StringType trims the value and escapes <, > and &, including the & of an existing
        ' entity. Invalid numbers give an empty string for NumericType and 0 for NumericType0.
        Assert.Equal("a &lt;b&gt; &amp;lt; c", app.XMLData(" a <b> &lt; c ", clsMyApp.MyDataType.StringType))
        Assert.Equal("12.5", app.XMLData("12.5", clsMyApp.MyDataType.NumericType))
        Assert.Equal("", app.XMLData("12a", clsMyApp.MyDataType.NumericType))
        Assert.Equal("0", app.XMLData("12a", clsMyApp.MyDataType.NumericType0))
        Assert.Equal(CStr(New Date(2011, 5, 15)), app.XMLData("2011-05-15 10:20:30", clsMyApp.MyDataType.DateType))
    End Sub

    <Fact>
    Public Sub CallProcess_StartsAProgram_AndKillProcess_EndsIt()
        ' A unique name, so GetProcessesByName matches only this test's process.
        Dim name As String = "evt" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim script As String = Path.Combine(Folder, name)
        Dim follower As String = Path.Combine(Directory.CreateDirectory(Path.Combine(Folder, "bin")).FullName, name)
        ' A script whose interpreter is a copy of tail under the same name: Mono names the process
        ' after that interpreter, and tail -f runs until it is killed.
        File.Copy("/usr/bin/tail", follower)
        File.WriteAllText(script, "#!" & follower & " -fn0" & vbLf)
        Process.Start("chmod", "+x " & script).WaitForExit()
        app.CallProcess(script)
        Assert.True(WaitFor(Function() Process.GetProcessesByName(name).Length = 1))
        app.KillProcess(name)
        Assert.True(WaitFor(Function() Process.GetProcessesByName(name).Length = 0))
    End Sub

    <Fact>
    Public Sub WaitSeconds_WaitsUpToTheGivenSeconds()
        Dim watch As Stopwatch = Stopwatch.StartNew()
        app.WaitSeconds(2)
        ' Two seconds requested, so between 1.0 and 2.5 seconds elapsed is accepted.
        Assert.InRange(watch.Elapsed.TotalSeconds, 1.0, 2.5)
    End Sub

End Class
