''' <summary>
''' The stand-in printer of stubs/printer.py, linked at "COM" + port number in the current
''' directory, where the form opens it; each label frame it takes is kept in Saved.
''' </summary>
Public NotInheritable Class PrinterStandIn
    Implements IDisposable

    Private ReadOnly process As Process
    Private ReadOnly port As String
    Public ReadOnly Saved As String = Path.GetTempFileName()

    Public Sub New(Optional ByVal options As String = "")
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(folder, "stubs", "printer.py"))
            folder = Path.GetDirectoryName(folder)
        Loop
        port = Path.Combine(Environment.CurrentDirectory, "COM1")
        Dim start As New ProcessStartInfo("python3", """" & Path.Combine(folder, "stubs", "printer.py") &
            """ """ & port & """ --save """ & Saved & """ " & options)
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        process = Process.Start(start)
        process.StandardOutput.ReadLine()   ' "printer ready on ..."
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        process.Kill()
        process.WaitForExit()
        File.Delete(port)
        File.Delete(Saved)
    End Sub
End Class
