Imports System.Reflection
Imports Microsoft.Win32
Imports Xunit

Public Class PrefrencesTests
    <Fact>
    Public Sub MovedSlidersAreSavedToTheRegistry()
        Dim window As New Tumbleweeds.Prefrences()
        window.TrackBar1.Value = 320
        window.TrackBar2.Value = 77
        window.TrackBar3.Value = 12
        Dim until = Date.Now.AddMilliseconds(1500)
        While Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        window.Timer1.Stop()
        ' Mono keeps an open key's values in memory: close the window's key so that later tests
        ' read what other processes write.
        CType(GetType(Tumbleweeds.Prefrences).GetField("Rkey", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(window), RegistryKey).Close()
        Using key = Registry.CurrentUser.OpenSubKey("Software\Tumbleweeds")
            Assert.Equal({-320, 77, 12}, {key.GetValue("spee"), key.GetValue("trans"), key.GetValue("emits")})
        End Using
    End Sub
End Class
