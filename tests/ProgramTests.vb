Imports System.Threading
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Starts each program under Mono with a screensaver switch, as Windows would, and watches it as a
''' user would: its exit, the pointer and the registry.
''' </summary>
Public Class ProgramTests
    ' Form1_Load takes a few seconds under Mono; the pointer is read once it is done.
    Private Const StartTime As Integer = 5000

    Private Shared Function Start(program As String, switch As String) As Process
        Dim exe = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ProgramTests).Assembly.Location), program & ".exe")
        Return Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & switch) With {.UseShellExecute = False})
    End Function

    <Theory, InlineData("Tumbleweeds"), InlineData("TumbleWeeds46")>
    Public Sub PreviewExitsAtOnce(program As String)
        Using preview = Start(program, "/p")
            Assert.True(preview.WaitForExit(10000))
            Assert.Equal(0, preview.ExitCode)
        End Using
    End Sub

    <Theory, InlineData("Tumbleweeds"), InlineData("TumbleWeeds46")>
    Public Sub ScreensaverEndsOnlyWhenThePointerMovesMoreThan10Pixels(program As String)
        Cursor.Position = New Point(300, 300)
        Using saver = Start(program, "/s")
            Thread.Sleep(StartTime)
            Cursor.Position = New Point(306, 306)
            Assert.False(saver.WaitForExit(1000))
            Cursor.Position = New Point(306, 320)
            Assert.True(saver.WaitForExit(5000))
            Assert.Equal(0, saver.ExitCode)
        End Using
    End Sub

    <Theory, InlineData("Tumbleweeds"), InlineData("TumbleWeeds46")>
    Public Sub SettingsRunShowsTheStoredValuesAndSavesThemUnchanged(program As String)
        Using key = Registry.CurrentUser.CreateSubKey("Software\Tumbleweeds")
            key.SetValue("spee", -700)
            key.SetValue("trans", 90)
            key.SetValue("emits", 30)
        End Using
        Using settings = Start(program, "/c")
            ' The window saves its sliders each second; Mono writes the registry file 3 s later.
            Thread.Sleep(StartTime + 5000)
            Assert.False(settings.HasExited)
            settings.Kill()
            settings.WaitForExit()
        End Using
        Using key = Registry.CurrentUser.OpenSubKey("Software\Tumbleweeds")
            Assert.Equal({-700, 90, 30}, {key.GetValue("spee"), key.GetValue("trans"), key.GetValue("emits")})
        End Using
    End Sub
End Class
