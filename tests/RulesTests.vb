Imports System.Numerics
Imports Xunit

''' <summary>The projection and rotation that both animations rest on.</summary>
Public Class RulesTests
    <Fact>
    Public Sub PerspectiveProjectsTowardsTheCameraInWholePixels()
        Dim cam As New Vector3(960, 540, 2000)
        ' Each delegate runs the same assertions, so both programs' Perspective functions must
        ' give identical results.
        For Each perspective In New Func(Of Vector3, Vector3, Vector3)() {AddressOf Tumbleweeds.Form1.Perspective, AddressOf TumbleWeeds_4._6.Form1.Perspective}
            ' With the camera at depth 2000, the 1000-pixel offset scales by 2000 / (2000 - 6000),
            ' giving -500, so x becomes 960 - 500 = 460; z is returned unchanged.
            Assert.Equal(New Vector3(460, 40, 6000), perspective(New Vector3(1960, 1540, 6000), cam))
            ' 200000 / -250000 is -0.8, which the integer division drops.
            Assert.Equal(New Vector3(960, 540, 252000), perspective(New Vector3(1060, 540, 252000), cam))
        Next
    End Sub

    <Fact>
    Public Sub RotatePointTurnsByYawAboutTheCentreAndByRollAboutZ()
        Dim quarter = CSng(Math.PI / 2)
        For Each rotate In New Func(Of Vector3, Vector3, Vector3, Vector3)() {AddressOf Tumbleweeds.Form1.Rotate_point, AddressOf TumbleWeeds_4._6.Form1.Rotate_point}
            ' Only the yaw component is set, and the expected result is a quarter turn about the
            ' centre (1, 0, 0). The 0.0001 tolerance absorbs Single rounding.
            Assert.InRange(Vector3.Distance(New Vector3(1, 0, -1), rotate(New Vector3(2, 0, 0), New Vector3(1, 0, 0), New Vector3(quarter, 0, 0))), 0, 0.0001)
            ' With the centre at zero, a quarter-turn roll should carry the x axis onto the y
            ' axis.
            Assert.InRange(Vector3.Distance(New Vector3(0, 1, 0), rotate(New Vector3(1, 0, 0), Vector3.Zero, New Vector3(0, 0, quarter))), 0, 0.0001)
        Next
    End Sub
End Class
