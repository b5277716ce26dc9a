Public Class ProcessHandler
    ''' <summary>
    ''' Returns "" when the process starts, and also exits if WaitForExit is set. Otherwise it
    ''' returns the exception message.
    ''' </summary>
    Public Shared Function StartMyProcess(ByVal AProcessName As String, ByVal AnArgString As String, ByVal aWorkingDirectory As String, ByVal WaitForExit As Boolean) As String
        Dim aProcess As Process
        Dim result As String = ""
        aProcess = New Process
        Try
            Dim startInfo As New ProcessStartInfo(AProcessName, AnArgString)
            startInfo.UseShellExecute = True
            startInfo.WorkingDirectory = aWorkingDirectory
            aProcess.StartInfo = startInfo
            aProcess.Start()
            If WaitForExit Then
                aProcess.WaitForExit()
            End If
        Catch ex As Exception
            result = ex.Message
        End Try
        ' Close frees only the handle. A process not waited for keeps running.
        aProcess.Close()
        Return result
    End Function
End Class
