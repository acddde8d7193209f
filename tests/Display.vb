''' <summary>
''' A display of the tests' own from Xvfb, ended by its process when the tests are done.
''' </summary>
Public Class Display
    Implements IDisposable

    Private ReadOnly Server As Process = Process.Start(New ProcessStartInfo("Xvfb", "-displayfd 1 -screen 0 1280x1024x24") With {.UseShellExecute = False, .RedirectStandardOutput = True})
    ''' <summary>Xvfb writes the number of the free display it took once it is ready.</summary>
    Public ReadOnly Name As String = ":" & Server.StandardOutput.ReadLine()

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Kill()
        Server.WaitForExit()
    End Sub
End Class
