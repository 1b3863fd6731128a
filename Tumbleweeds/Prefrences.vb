Imports Microsoft.Win32

Public Class Prefrences
    Private Rkey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Tumbleweeds")

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Form1 reads the speed as a negative value, so the slider is stored negated.
        Rkey.SetValue("spee", TrackBar1.Value * -1)
        Rkey.SetValue("trans", TrackBar2.Value)
        Rkey.SetValue("emits", TrackBar3.Value)
    End Sub

    Private Sub Prefrences_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        End
    End Sub
End Class
