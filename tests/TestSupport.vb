' The tests share the working directory, Mono's registry and the open forms.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs each test in its own empty folder, which is the working directory and so the
''' AppStartupPath of every clsMyApp the test creates.
''' </summary>
Public MustInherit Class TempFolderTest
    Implements IDisposable

    Private ReadOnly previousFolder As String = Environment.CurrentDirectory
    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "evtaro-" & Guid.NewGuid().ToString("N"))

    Protected Sub New()
        Directory.CreateDirectory(Folder)
        Environment.CurrentDirectory = Folder
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = previousFolder
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>Polls the condition for up to five seconds.</summary>
    Protected Shared Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Do Until condition()
            If watch.Elapsed.TotalSeconds > 5 Then Return False
            Threading.Thread.Sleep(50)
        Loop
        Return True
    End Function

End Class

''' <summary>
''' Closes the modal dialogs that the code under test opens: on each tick of a WinForms timer it
''' records the name and texts of every new modal form, then presses its button named
''' ButtonName, or else its AcceptButton.
''' </summary>
Friend Class DialogCloser
    Implements IDisposable

    Private WithEvents tmrClose As New Timer With {.Interval = 100}
    Private ReadOnly buttonName As String
    Private ReadOnly handled As New List(Of Form)
    Public ReadOnly Shown As New List(Of String)

    Public Sub New(Optional ByVal buttonName As String = "")
        Me.buttonName = buttonName
        tmrClose.Start()
    End Sub

    Private Sub tmrClose_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrClose.Tick
        For Each frm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If frm.Modal AndAlso Not handled.Contains(frm) Then
                handled.Add(frm)
                Shown.Add(frm.Name & ": " & AllText(frm))
                If buttonName <> "" AndAlso frm.Controls.Find(buttonName, True).Length > 0 Then
                    CType(frm.Controls.Find(buttonName, True)(0), Button).PerformClick()
                Else
                    frm.AcceptButton.PerformClick()
                End If
            End If
        Next
    End Sub

    Private Shared Function AllText(ByVal ctl As Control) As String
        Dim text As String = ctl.Text
        For Each child As Control In ctl.Controls
            text &= vbLf & AllText(child)
        Next
        Return text
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        tmrClose.Dispose()
    End Sub

End Class
