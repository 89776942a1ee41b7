''' <summary>
''' Starts DTSampleFS.exe under mono and passes only if it exits by itself with code 0 within ten
''' seconds, and no sooner than one second.
''' </summary>
Public Class DTSampleFSTests

    <Fact>
    Public Sub Form1StartsAndClosesItself()
        Dim Info As New ProcessStartInfo("mono", """" & Path.Combine(App.BinDir, "DTSampleFS.exe") & """")
        Info.UseShellExecute = False
        Dim Started As Date = Now
        Using p As Process = Process.Start(Info)
            Assert.True(p.WaitForExit(10000), "Form1 did not close itself")
            Assert.Equal(0, p.ExitCode)
        End Using
        Assert.True((Now - Started).TotalSeconds >= 1)
    End Sub

End Class
