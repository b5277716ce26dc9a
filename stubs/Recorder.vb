''' <summary>
''' Stand-in for the viewer (dataexplorer.exe) and the merge tool (GDXmerge2.exe), which DEM starts
''' from its own folder. It adds a line with the arguments it got to a log file beside itself,
''' named after the program (dataexplorer.log, GDXmerge2.log), and exits.
''' </summary>
Module Recorder
    Sub Main(ByVal args As String())
        Dim log As String = IO.Path.ChangeExtension(Reflection.Assembly.GetExecutingAssembly().Location, ".log")
        IO.File.AppendAllText(log, String.Join(" ", args) & Environment.NewLine)
    End Sub
End Module
