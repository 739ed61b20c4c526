''' <summary>
''' Checks the dialog and form helpers of clsMyApp. Form titles and tooltips are converted between
''' Unicode, TCVN3 and unsigned text according to the font flags. ErrHandle appends to the log and
''' shows frmErrHandle, and MsgBox returns the result of the button pressed, with DialogCloser
''' pressing the buttons.
''' </summary>
Public Class FormTests
    Inherits TempFolderTest

    <Fact>
    Public Sub SetTitleFont_And_SetToolTipFont_ConvertTextForTheFonts()
        Dim app As New clsMyApp
        ' Both flags False makes the helpers convert Unicode to TCVN3: Hà Nội becomes Hµ Néi.
        app.glbIsFontUnicode_FormTitle = False
        app.glbIsFontUnicode_ToolTip = False
        Using frm As New Form With {.Name = "frmTest", .Text = "Hà Nội"}
            Dim bar As New ToolStrip
            bar.Items.Add(New ToolStripButton With {.ToolTipText = "Hà Nội"})
            frm.Controls.Add(bar)
            app.SetTitleFont(frm)
            Assert.Equal("Hµ Néi", frm.Text)
            frm.Text = "Hà Nội"
            ' A second call on the same form leaves the text alone; passing True converts it
            ' again.
            app.SetTitleFont(frm)
            Assert.Equal("Hà Nội", frm.Text)
            app.SetTitleFont(frm, True)
            Assert.Equal("Hµ Néi", frm.Text)
            app.SetToolTipFont(frm)
            Assert.Equal("Hµ Néi", bar.Items(0).ToolTipText)
        End Using

        ' With both title flags True the title is written unsigned, Ha Noi.
        app.glbIsFontUnicode_FormTitle = True
        app.glbIsFontUnicodeTCVN3_FormTitle = True
        Using frm As New Form With {.Name = "frmOther", .Text = "Hà Nội"}
            app.SetTitleFont(frm)
            Assert.Equal("Ha Noi", frm.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ErrHandle_AppendsToTheLogAndShowsTheError()
        ' The entry written beforehand must still lead the file, so ErrHandle appends rather than
        ' overwrites.
        File.WriteAllText(ErrorLog.LOG_FILE, "earlier entry" & vbLf)
        Dim app As New clsMyApp
        Using closer As New DialogCloser
            app.ErrHandle(New InvalidOperationException("Mất kết nối"), "TestTitle", "Lỗi lưu dữ liệu")
            Assert.Single(closer.Shown)
            Assert.StartsWith("frmErrHandle:", closer.Shown(0))
            Assert.Contains("Lỗi lưu dữ liệu", closer.Shown(0))
            Assert.Contains("Mất kết nối", closer.Shown(0))
        End Using
        Assert.True(app.glbIsFontUnicode_FormTitle)
        Dim log As String = File.ReadAllText(ErrorLog.LOG_FILE)
        Assert.StartsWith("earlier entry", log)
        Assert.Contains("TestTitle", log)
        Assert.Contains("Mất kết nối", log)
    End Sub

    <Fact>
    Public Sub MsgBox_ReturnsTheButtonPressed_AndEnterPressesTheDefault()
        Dim app As New clsMyApp
        ' The closer presses cmdNo, the button made for MsgBoxResult.No, so MsgBox returns No.
        Using closer As New DialogCloser("cmdNo")
            Assert.Equal(CLng(MsgBoxResult.No), app.MsgBox("Lưu thay đổi?", MsgBoxStyle.YesNo))
            Assert.StartsWith("frmMsgBox:", closer.Shown(0))
            Assert.Contains("Lưu thay đổi?", closer.Shown(0))
        End Using
        Using closer As New DialogCloser
            ' Default command 2 is the third YesNoCancel button, Cancel, which the closer presses
            ' as the AcceptButton.
            Assert.Equal(CLng(MsgBoxResult.Cancel), app.MsgBox("Tiếp tục?", MsgBoxStyle.YesNoCancel, 2))
        End Using
    End Sub

End Class
