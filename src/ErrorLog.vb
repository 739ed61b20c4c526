''' <summary>
''' Appends error entries to the text file ErrorLog.txt in the working directory, creating it
''' when missing. Each entry holds the time, the title, the message and the stack trace.
''' </summary>
Public Class ErrorLog

    Public Const LOG_FILE As String = "ErrorLog.txt"

    Public Shared Sub WriteToErrorLog(ByVal msg As String, ByVal stkTrace As String, ByVal title As String)
        Using sw As New System.IO.StreamWriter(LOG_FILE, True)
            sw.WriteLine("Time: " & Format(Now, "yyyy-MM-dd HH:mm:ss"))
            sw.WriteLine("Title: " & title)
            sw.WriteLine("Message: " & msg)
            sw.WriteLine("StackTrace: " & stkTrace)
            sw.WriteLine("----------------------------------------")
        End Using
    End Sub

End Class
