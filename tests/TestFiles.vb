<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Writes test input into a new temporary folder.
''' </summary>
Public Class TestFiles
    ''' <summary>
    ''' A random name under the temp path gives each instance its own folder, created by the
    ''' constructor so Write can be used at once.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        Directory.CreateDirectory(Folder)
    End Sub

    ''' <summary>
    ''' Overwrites any earlier file of that name and returns the full path, so calls can be nested
    ''' inside constructor arguments.
    ''' </summary>
    Public Function Write(ByVal aName As String, ByVal aText As String) As String
        Dim aPath As String = Path.Combine(Folder, aName)
        File.WriteAllText(aPath, aText)
        Return aPath
    End Function
End Class

''' <summary>
''' Debian's aiosmtpd as the SMTP relay stand-in on 127.0.0.1:25, delivering into a maildir.
''' </summary>
Public Class Relay
    Implements IDisposable
    ''' <summary>
    ''' A fresh maildir per relay; delivered mails land in its "new" subfolder, which Mails reads.
    ''' </summary>
    Public ReadOnly MailDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly _process As Process

    Public Sub New()
        _process = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m aiosmtpd -n -l 127.0.0.1:25 -c aiosmtpd.handlers.Mailbox " & MailDir) With {.UseShellExecute = False})
        ' Polls up to 100 times, 100 ms apart, until port 25 accepts a connection; if it never
        ' does, the constructor returns anyway and the mail assertions fail.
        For i As Integer = 1 To 100
            Try
                Using client As New System.Net.Sockets.TcpClient("127.0.0.1", 25)
                    Exit For
                End Using
            Catch ex As System.Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Function Mails() As String()
        Dim newMails As String = Path.Combine(MailDir, "new")
        ' Before the first delivery the "new" folder doesn't exist, and Mails returns an empty
        ' array.
        If Not Directory.Exists(newMails) Then Return New String() {}
        Return Array.ConvertAll(Directory.GetFiles(newMails), Function(f) File.ReadAllText(f))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _process.Kill()
        _process.WaitForExit()
    End Sub
End Class
