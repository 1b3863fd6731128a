' A full-screen particle animation that reads its settings from a registry key and sizes a
' borderless window to the whole virtual screen. Each Timer1 tick pans the camera, moves the
' active emitters and their particle slices, draws each particle as stacked blended circles into
' an integer pixel buffer, then copies that buffer into a bitmap shown in a PictureBox. The first
' command-line argument picks config mode, where the Prefrences form drives settings live, or run
' mode, where mouse movement, a click or a key press ends the process. Frame time decides how many
' emitters are active, and Timer2 flips a flag that changes how emitters respawn.
Imports Microsoft.Win32
Imports System.Numerics
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Public Class Form1
    ''' <summary>
    ''' Created if absent, and read below for the "trans", "spee" and "emits" values.
    ''' </summary>
    Private Rkey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Tumbleweeds")

    ''' <summary>
    ''' Each emitter owns a fixed slice of MaxPart particles, so emitter n uses indices n*2000 up to
    ''' n*2000+1999.
    ''' </summary>
    Private MaxPart As Integer = 2000
    Private MaxEmit As Integer = 100
    ''' <summary>
    ''' Number of emitters actually moved and drawn; adjusted every frame from the measured frame
    ''' time.
    ''' </summary>
    Private CurMaxE As Integer = MaxEmit
    Private totpart As Integer = MaxPart * MaxEmit
    Private Particles(MaxPart * MaxEmit) As Particle
    Private Pspread As Integer = 40
    Private Emits(MaxEmit) As Emitter
    Private Rng As Random = New Random
    Private Swidth As Integer
    Private Sheight As Integer
    Private Bigarray() As Integer
    ''' <summary>
    ''' Weight of the existing pixel in Pixel's blend, out of 256; the default 160 keeps 62.5% of
    ''' what is already there.
    ''' </summary>
    Private Blendv As Integer = CType(Rkey.GetValue("trans", 160), Integer)
    Private bmp As Bitmap
    Private Size_array As Integer
    Private screencenter As Vector3
    Private cam As Vector3
    Private camtarget As Vector3
    Private picbox As PictureBox = New PictureBox
    Private D_speed As Stopwatch = New Stopwatch
    Private mode As Boolean = False
    ''' <summary>
    ''' Stored negated, so a larger trackbar value gives a more negative Z velocity and faster
    ''' approach; default -50.
    ''' </summary>
    Private speed As Integer = CType(Rkey.GetValue("spee", -50), Integer)


    ''' <summary>
    ''' Size is a world-space offset used to derive the on-screen radius; Colour is a packed ARGB
    ''' integer.
    ''' </summary>
    Structure Particle
        Dim Location As Vector3
        Dim Velocity As Vector3
        Dim Accelerate As Vector3
        Dim Size As Integer
        Dim Colour As Integer
    End Structure
    ''' <summary>
    ''' Location is the respawn point, Rcenter the current centre that moves and serves as the
    ''' rotation pivot, and Angle the yaw/pitch/roll applied each tick; PEnd is exclusive.
    ''' </summary>
    Structure Emitter
        Dim Type As Integer
        Dim Location As Vector3
        Dim Rcenter As Vector3
        Dim Velocity As Vector3
        Dim Size As Integer
        Dim Angle As Vector3
        Dim PStart As Integer
        Dim PEnd As Integer
    End Structure
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim RunMode() As String
        Dim configmode As Boolean = False

        RunMode = Environment.GetCommandLineArgs()
        If RunMode.Length > 1 Then
            ' "p" exits at once and "s" overrides "c"; with no argument the form opens in config
            ' mode.
            If InStr(RunMode(1), "c") > 0 Then
                configmode = True
            End If
            If InStr(RunMode(1), "p") > 0 Then
                End
            End If
            If InStr(RunMode(1), "s") > 0 Then
                configmode = False
            End If
        Else
            configmode = True
        End If
        Array.Clear(RunMode, 0, RunMode.Length)
        If Not configmode Then
            CheckBox1.Checked = False
            Config()
            Prefrences.Timer1.Enabled = False
            Cursor.Hide()
        Else
            Config()
            ' Config has just attached this handler to the picture box, so in config mode key
            ' presses on it are ignored.
            RemoveHandler picbox.KeyPress, AddressOf Form1_KeyPress
            TopMost = False
            CheckBox1.Checked = True
            Prefrences.Visible = True
            Prefrences.TopMost = True
        End If

        ' Baseline cursor position that Timer1 compares against in run mode.
        Mousey = Cursor.Position
        Randomize()
        Setup_Particlesystem()

        Timer1.Enabled = True
        Timer1.Start()
        Timer2.Enabled = True
        Timer2.Start()

    End Sub

    Dim Mousey As Point

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Dim pnt As Point

        pnt = Cursor.Position
        If Not CheckBox1.Checked Then
            ' The baseline is refreshed every tick, so only a jump of more than 10 pixels on
            ' either axis within one tick ends the program.
            If Math.Abs(Mousey.X - pnt.X) > 10 OrElse Math.Abs(Mousey.Y - pnt.Y) > 10 Then
                Ender()
            Else
                Mousey = pnt
            End If
        Else
            speed = Prefrences.TrackBar1.Value * -1
            MaxEmit = Prefrences.TrackBar3.Value
        End If
        ' Removing the handler before the frame and adding it back afterwards keeps exactly one
        ' Click subscription on the picture box.
        RemoveHandler picbox.Click, AddressOf Form1_Click

        Blendv = Prefrences.TrackBar2.Value
        If CheckBox1.Checked Then
            MaxEmit = Prefrences.TrackBar3.Value
        End If

        ' Clamps the active count when the preference is lowered below it.
        If CurMaxE > MaxEmit Then CurMaxE = MaxEmit
        ' Order matters: drawing must finish before MakeBMP, which also clears the buffer for the
        ' next frame.
        D_speed.Start()
        Move_Cam()
        Mover()
        Draw_Particles()
        MakeBMP()
        D_speed.Stop()

        Dim Dtime As Double = D_speed.Elapsed.TotalMilliseconds
        ' Under 29 ms adds one emitter and over 31 ms removes one, but not below 15; the band in
        ' between holds steady. For example, 35 ms with 40 emitters gives 39.
        If CurMaxE < MaxEmit AndAlso Dtime < 29 Then
            CurMaxE += 1
        End If
        If CurMaxE > 15 AndAlso Dtime > 31 Then
            CurMaxE -= 1
        End If

        ' Recomputed after the adjustment so the next draw covers exactly the active slices.
        totpart = MaxPart * CurMaxE
        Label1.Text = String.Format("Frame Time (ms): {0:n2}{1}Potential FPS: {2:n2}{3}{4} objects", Dtime, vbCrLf, 1000 / Dtime, vbCrLf, CurMaxE)
        D_speed.Reset()
        AddHandler picbox.Click, AddressOf Form1_Click
    End Sub


    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        ' A true flag always clears on the next tick; a false flag turns on with even odds.
        If mode Then
            mode = False
        Else
            If Rng.Next(2) = 1 Then
                mode = True
            End If
        End If
    End Sub

    Private Sub Config()

        ' Defaults to 50 emitters when the registry holds no value.
        MaxEmit = CType(Rkey.GetValue("emits", 50), Integer)
        Prefrences.TrackBar3.Value = MaxEmit
        Prefrences.TrackBar1.Value = speed * -1
        CurMaxE = MaxEmit
        BackColor = Color.Black
        Swidth = SystemInformation.VirtualScreen.Width
        Sheight = SystemInformation.VirtualScreen.Height
        FormBorderStyle = FormBorderStyle.None

        Width = Swidth
        Height = Sheight
        ' Format32bppRgb ignores the top byte, so alpha packed into the buffer has no visible
        ' effect.
        bmp = New Bitmap(Swidth, Sheight, PixelFormat.Format32bppRgb)
        Left = 0
        Top = 0

        ' One integer per screen pixel, row-major.
        Size_array = Swidth * Sheight
        Array.Resize(Bigarray, Size_array)

        screencenter.X = Swidth >> 1
        screencenter.Y = Sheight >> 1

        screencenter.Z = 2000
        ' The target starts equal to the camera, so Move_Cam picks a fresh target on the first
        ' tick.
        cam = New Vector3(Swidth >> 1, Sheight >> 1, 2000)
        camtarget = cam

        picbox.Top = 0
        picbox.Width = Swidth
        picbox.Height = Sheight
        picbox.WaitOnLoad = False
        picbox.Parent = Me
        AddHandler picbox.KeyPress, AddressOf Form1_KeyPress
        ' Adds the picture box only once, even if Config runs again.
        If Not picbox.Created Then
            Controls.Add(picbox)
        End If
        TopMost = True
        Prefrences.TrackBar2.Value = Blendv
    End Sub

    Public Sub Setup_Particlesystem()
        Dim emt As Integer
        Dim spdmod As Integer

        ' All 100 emitters are built whatever MaxEmit is, so raising CurMaxE later only reveals
        ' emitters that already exist.
        For emt = 0 To 99
            Emits(emt).PStart = emt * MaxPart
            Emits(emt).PEnd = Emits(emt).PStart + MaxPart
            Emits(emt).Location = New Vector3(Rng.Next(-20000, 20000), Rng.Next(-18000, 18000), Rng.Next(250000, 550000))
            ' With speed -50, spdmod falls in -2050..-301, and Z velocity is drawn from 2*spdmod
            ' up to spdmod-1. For example, spdmod -1000 gives -2000 to -1001.
            spdmod = Rng.Next(((-2000 + speed)), (-250 + speed))
            Emits(emt).Velocity = New Vector3(Rng.Next(-15, 16), Rng.Next(-15, 16), Rng.Next(spdmod * 2, spdmod))
            Emits(emt).Type = Rng.Next(3)
            ' NextDouble Mod 0.05 yields 0 to just under 0.05 radians per axis per tick; the sign
            ' is flipped half the time.
            Emits(emt).Angle = New Vector3(Rng.NextDouble() Mod 0.05, Rng.NextDouble() Mod 0.05, Rng.NextDouble() Mod 0.05)
            If Rng.Next(2) = 1 Then
                Emits(emt).Angle *= -1
            End If

            Emits(emt).Rcenter = Emits(emt).Location
        Next emt

        For emt = 0 To 99
            Make_Particle(emt)
        Next emt
    End Sub

    Public Function Make_Particle(ems As Integer) As Integer
        ' One random colour per emitter, with alpha 16 to 255 and random RGB.
        Dim Erand As Integer = (Rng.Next(16, 256) << 24) + (Rng.Next(256) << 16) + (Rng.Next(256) << 8) + Rng.Next(256)

        For prt = Emits(ems).PStart To Emits(ems).PEnd - 1
            ' While the flag is set, every emitter respawns as type 1 with a spread of 100 to 999
            ' chosen per particle.
            If mode Then
                Emits(ems).Type = 1
                Pspread = Rng.Next(100, 1000)
            Else
                Pspread = 40
            End If

            Select Case Emits(ems).Type
                Case 0
                    Particles(prt).Velocity = RandValue_Sphere1(Vector3.Zero, Pspread)
                Case 1
                    Particles(prt).Velocity = RandValue_Sphere2(Vector3.Zero, Pspread)
                    If mode Then
                        ' The colour derives from the emitter index; for ems 3 this gives A 131, R
                        ' 35, G 35, B 35.
                        Erand = ((128 + ems) << 24) + ((32 + ems) << 16) + ((32 + ems) << 8) + ems + 32
                    End If

                Case Else
                    Particles(prt).Velocity = RandValue_Cube(Vector3.Zero, Pspread)
            End Select

            ' Particles start around the spawn point, offset by their initial velocity.
            Particles(prt).Location = Emits(ems).Location + Particles(prt).Velocity
            Particles(prt).Size = Rng.Next(8, 65)
            Particles(prt).Colour = Erand
        Next prt
        Return 0
    End Function
    ''' <summary>
    ''' Once an emitter's centre passes Z below 1, it gets a new velocity, this time up to 3*spdmod,
    ''' returns to its spawn point and rebuilds its particles.
    ''' </summary>
    Public Sub Mover()
        Dim emt As Integer


        For emt = 0 To CurMaxE - 1
            Emits(emt).Rcenter += Emits(emt).Velocity
            If Emits(emt).Rcenter.Z < 1 Then
                Dim spdmod As Integer = Rng.Next(((-2000 + speed)), (-250 + speed))
                Emits(emt).Velocity = New Vector3(Rng.Next(-15, 16), Rng.Next(-15, 16), Rng.Next(spdmod * 3, spdmod))
                Emits(emt).Rcenter = Emits(emt).Location
                Emits(emt).Type = Rng.Next(3)
                Make_Particle(emt)
            End If

            ' Parallel.For returns only after every iteration finishes, so emt does not change
            ' while the lambda runs.
            Parallel.For(Emits(emt).PStart, Emits(emt).PEnd, Sub(prt As Integer)
                                                                 Particles(prt).Location += Emits(emt).Velocity
                                                                 Particles(prt).Location += Particles(prt).Velocity


                                                                 ' Velocity is rotated along with position, so each
                                                                 ' particle's motion curls around the moving centre;
                                                                 ' while the flag is set, velocity also decays 5% per
                                                                 ' tick.
                                                                 Particles(prt).Location = Rotate_point(Particles(prt).Location, Emits(emt).Rcenter, Emits(emt).Angle)
                                                                 Particles(prt).Velocity = Rotate_point(Particles(prt).Velocity, Vector3.Zero, Emits(emt).Angle)
                                                                 If mode Then Particles(prt).Velocity *= 0.95
                                                             End Sub)
        Next emt
    End Sub
    ''' <summary>
    ''' Conjugation t*v*t' rotates the offset from the centre. The W of 1 only feeds the scalar
    ''' part, which is discarded.
    ''' </summary>
    Public Shared Function Rotate_point(Vect As Vector3, CenterPoint As Vector3, Radians As Vector3) As Vector3
        Dim locq, t, tx As Quaternion
        Vect -= CenterPoint

        t = Quaternion.CreateFromYawPitchRoll(Radians.X, Radians.Y, Radians.Z)

        locq = New Quaternion(Vect, 1.0)

        tx = t * locq
        tx *= Quaternion.Conjugate(t)

        Vect.X = tx.X
        Vect.Y = tx.Y
        Vect.Z = tx.Z

        Vect += CenterPoint


        Return Vect
    End Function
    Public Sub Draw_Particles()
        ' Only particles beyond |cam.Z|+2000 are drawn, which also keeps the Perspective
        ' denominator nonzero.
        Parallel.For(0, totpart, Sub(pt As Integer)
                                     Dim loc, size As Vector3
                                     loc = Particles(pt).Location
                                     size = loc
                                     If loc.Z > (Math.Abs(cam.Z)) + 2000 Then
                                         size.X += Particles(pt).Size
                                         size.Y += Particles(pt).Size

                                         ' With Z beyond the camera the denominator is negative,
                                         ' so the offset point projects to a smaller X. For
                                         ' example, Z 22000, cam.Z 2000 and Size 40 give 2000*40 \
                                         ' -20000 = -4, a radius of 4.
                                         size = Perspective(size, cam)
                                         loc = Perspective(loc, cam)

                                         ' Concentric circles every 2 pixels overlap, so central
                                         ' pixels get blended more often and look denser.
                                         For radius = CType(loc.X - size.X, Integer) To 0 Step -2
                                             Circles(CType(loc.X, Integer), CType(loc.Y, Integer), radius, Particles(pt).Colour)
                                         Next
                                     End If
                                 End Sub)

    End Sub

    ''' <summary>
    ''' Scales the X and Y offsets from the camera by campos.Z/(campos.Z-loc.Z) using integer
    ''' division, then re-centres them.
    ''' </summary>
    Public Shared Function Perspective(loc As Vector3, campos As Vector3) As Vector3
        loc.X = campos.Z * (loc.X - campos.X)
        loc.X = loc.X \ (campos.Z - loc.Z)
        loc.X += campos.X

        loc.Y = campos.Z * (loc.Y - campos.Y)
        loc.Y = loc.Y \ (campos.Z - loc.Z)
        loc.Y += campos.Y

        Return loc
    End Function

    Public Sub Circles(xpos As Integer, ypos As Integer, radius As Integer, tc As Integer)

        Dim YS, X, Y As Integer

        ' A circle touching or crossing any screen edge, including row or column 0, is skipped
        ' entirely, so no clipping is needed.
        If xpos + radius >= Swidth Or xpos - radius <= 0 Then
        ElseIf ypos + radius >= Sheight Or ypos - radius <= 0 Then
        Else
            For X = -radius To radius
                ' Half-height of column X, floored, so each column spans -YS..YS.
                YS = Int(Math.Sqrt(radius * radius - X * X))
                For Y = -YS To YS
                    Pixel(X + xpos + (Y + ypos) * Swidth, tc)
                Next Y
            Next X
        End If
    End Sub

    ''' <summary>
    ''' Computes src + (dst - src)*Blendv/256 for red and blue together in one masked word and green
    ''' separately. For example, src red 200, dst 0 and Blendv 160 give 200 - 125 = 75. The incoming
    ''' alpha byte is dropped.
    ''' </summary>
    Public Sub Pixel(location As Integer, tcol As Integer)

        Dim tr As UInteger

        tr = CType(tcol And &HFF00FF, UInteger)
        Dim tg As Integer = tcol And &HFF00

        tr = CType(tr + ((((Bigarray(location) And &HFF00FF) - tr) * Blendv) >> 8), UInteger)
        tg = tg + ((((Bigarray(location) And &HFF00) - tg) * Blendv) >> 8)
        Bigarray(location) = CInt((tr And &HFF00FFUL) Or (tg And &HFF00))

    End Sub


    Public Sub MakeBMP()
        Dim rect As New Rectangle(0, 0, Swidth, Sheight)
        Dim bmpData As BitmapData = bmp.LockBits(rect, ImageLockMode.WriteOnly, bmp.PixelFormat)

        ' Copies the whole buffer into the locked bitmap in one call.
        Marshal.Copy(Bigarray, 0, bmpData.Scan0, Size_array)

        bmp.UnlockBits(bmpData)


        picbox.Image = bmp
        ' Clears the buffer so the next frame starts black.
        Array.Clear(Bigarray, 0, Size_array)
    End Sub

    ''' <summary>
    ''' Normalises a random integer direction and scales it to exactly scaler, so particles sit on a
    ''' sphere surface.
    ''' </summary>
    Public Function RandValue_Sphere1(direc As Vector3, scaler As Integer) As Vector3
        direc.X += Rng.Next(-5000, 5001)
        direc.Y += Rng.Next(-5000, 5001)
        direc.Z += Rng.Next(-5000, 5001)

        direc = Vector3.Normalize(direc)
        direc = Vector3.Multiply(direc, scaler)

        Return direc
    End Function

    Public Function RandValue_Sphere2(direc As Vector3, scaler As Integer) As Vector3
        direc.X += Rng.Next(-5000, 5001)
        direc.Y += Rng.Next(-5000, 5001)
        direc.Z += Rng.Next(-5000, 5001)

        direc = Vector3.Normalize(direc)
        ' Length is random from 0 to scaler inclusive, giving a filled ball that is denser toward
        ' the centre.
        direc = Vector3.Multiply(direc, Rng.Next(scaler + 1))

        Return direc
    End Function
    Public Function RandValue_Cube(direc As Vector3, scaler As Integer) As Vector3
        Dim o As Vector3 = direc
        direc.X += Rng.Next(-scaler, scaler + 1)
        direc.Y += Rng.Next(-scaler, scaler + 1)
        direc.Z += Rng.Next(-scaler, scaler + 1)
        ' Offsets nearer than scaler/2 are doubled, hollowing the core; with scaler 40, (10,5,-3)
        ' becomes (20,10,-6).
        If Vector3.Distance(direc, o) < scaler >> 1 Then direc *= 2
        Return direc
    End Function


    Public Sub Move_Cam()
        ' Within 32 pixels on both axes, a new target is picked within a third of the half-screen
        ' around centre; with width 1920 that is 960 plus -320..319.
        If Math.Abs(cam.X - camtarget.X) < 32 AndAlso Math.Abs(cam.Y - camtarget.Y) < 32 Then
            camtarget.X = screencenter.X + Rng.Next(-screencenter.X \ 3, screencenter.X \ 3)
            camtarget.Y = screencenter.Y + Rng.Next(-screencenter.Y \ 3, screencenter.Y \ 3)
        Else
            ' Moves 1% of the remaining distance each tick, so panning slows on approach; Z never
            ' changes because the target shares the camera's Z.
            cam = Vector3.Lerp(cam, camtarget, 0.01)
        End If
    End Sub

    Private Sub Form1_Click(sender As Object, e As EventArgs) Handles MyBase.Click, Me.MouseClick
        Ender()
    End Sub

    Private Sub Form1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MyBase.KeyPress
        If Not CheckBox1.Checked Then Ender()
    End Sub
    ''' <summary>
    ''' Timers stop first so no tick runs while End terminates the process.
    ''' </summary>
    Public Sub Ender()
        Timer1.Stop()
        Timer2.Stop()
        End
    End Sub


End Class
