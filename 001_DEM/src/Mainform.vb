Public Class Mainform

    Public Shared ReadOnly Property DEMVersion() As String
        Get
            Return " DEM version " & My.Application.Info.Version.ToString
        End Get
    End Property

    ''' <summary>
    ''' Runs the DoIt file named on the command line. On an error the message stays in lblError
    ''' and the DoIt file is shown, otherwise DEM closes.
    ''' </summary>
    Private Sub Mainform_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim args() As String
        args = System.Environment.GetCommandLineArgs
        Dim aManager As New GseManager(args(1))
        If aManager.Go(Me) = "" Then
            Me.Close()
        Else
            ShowDoitForm.Show()
        End If
    End Sub
End Class
