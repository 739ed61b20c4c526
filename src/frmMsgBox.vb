''' <summary>
''' The program's message box. clsMyApp.MsgBox sets Message, StyleMessage (the buttons, as in
''' MsgBoxStyle) and DefaultCommand (the position of the button that Enter presses), shows it with
''' ShowDialog and reads ResultMessage, the MsgBoxResult of the button that closed it.
''' </summary>
Public Class frmMsgBox

    Public Message As String = ""
    Public StyleMessage As Long = 0
    Public DefaultCommand As Long = 0
    Public ResultMessage As Long = 0

    ' Button captions, indexed by MsgBoxResult: Ok, Cancel, Abort, Retry, Ignore, Yes, No.
    Private ReadOnly ButtonText() As String = {"", "Đồng ý", "Hủy bỏ", "Dừng", "Thử lại", "Bỏ qua", "Có", "Không"}

    Private Sub frmMsgBox_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim results() As MsgBoxResult
        txtMessage.Text = Message
        Select Case StyleMessage And 7
            Case MsgBoxStyle.OkCancel
                results = {MsgBoxResult.Ok, MsgBoxResult.Cancel}
            Case MsgBoxStyle.AbortRetryIgnore
                results = {MsgBoxResult.Abort, MsgBoxResult.Retry, MsgBoxResult.Ignore}
            Case MsgBoxStyle.YesNoCancel
                results = {MsgBoxResult.Yes, MsgBoxResult.No, MsgBoxResult.Cancel}
            Case MsgBoxStyle.YesNo
                results = {MsgBoxResult.Yes, MsgBoxResult.No}
            Case MsgBoxStyle.RetryCancel
                results = {MsgBoxResult.Retry, MsgBoxResult.Cancel}
            Case Else
                results = {MsgBoxResult.Ok}
        End Select
        For Each result As MsgBoxResult In results
            Dim cmd As New Button
            cmd.Name = "cmd" & result.ToString
            cmd.Text = ButtonText(result)
            cmd.Tag = result
            AddHandler cmd.Click, AddressOf cmdResult_Click
            pnlButtons.Controls.Add(cmd)
        Next
        If DefaultCommand >= 0 And DefaultCommand < results.Length Then
            Me.AcceptButton = pnlButtons.Controls(CInt(DefaultCommand))
            Me.ActiveControl = pnlButtons.Controls(CInt(DefaultCommand))
        End If
    End Sub

    Private Sub cmdResult_Click(ByVal sender As Object, ByVal e As EventArgs)
        ResultMessage = sender.Tag
        Me.Close()
    End Sub

End Class
