''' <summary>
''' The program's error report. clsMyApp.ErrHandle sets ex and msgError and shows it with
''' ShowDialog: msgError and the exception's message above, its details below.
''' </summary>
Public Class frmErrHandle

    Public ex As Exception
    Public msgError As String = ""

    Private Sub frmErrHandle_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        lblMessage.Text = (msgError & vbCrLf & ex.Message).Trim()
        txtDetail.Text = ex.ToString()
    End Sub

End Class
