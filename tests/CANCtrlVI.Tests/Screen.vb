''' <summary>
''' An X display from Xvfb, for the message boxes that the component shows, and a person's Return
''' key (xdotool) that closes each one.
''' </summary>
Public Class Screen
    Implements IDisposable

    Private ReadOnly server As Process

    Public Sub New()
        Dim info As New ProcessStartInfo("Xvfb", "-displayfd 1") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        server = Process.Start(info)
        Environment.SetEnvironmentVariable("DISPLAY", ":" & server.StandardOutput.ReadLine())
    End Sub

    ''' <summary>Runs action, which shows a message box, and presses Return until it has ended.</summary>
    Public Sub Answer(ByVal action As Action)
        Dim caller As New Thread(Sub() action())
        caller.Start()
        While Not caller.Join(200)
            Process.Start("xdotool", "key Return").WaitForExit()
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Kill()
    End Sub
End Class
