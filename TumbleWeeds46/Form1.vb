' A full-screen 3D particle animation: clouds of alpha-blended discs fly toward a drifting camera,
' run as a preview or settings window or as a screensaver that quits on input. Timer1 drives each
' frame in a fixed order: Move_Cam, then Mover, then Draw_Particles, then MakeBMP. Draw_Particles
' blends circles into the shared Bigarray pixel buffer, and MakeBMP copies that buffer into the
' bitmap shown in picbox and clears it. Timer2 briefly switches on a shared mode flag that changes
' how particle clouds are respawned and slowed. Frame time decides how many emitters are active.
Imports System.Numerics

Public Class Form1
    ''' <summary>
    ''' Settings live under HKCU\Software\Tumbleweeds in the values "trans", "spee" and "emits",
    ''' each read with a default when missing.
    ''' </summary>
    Dim Rkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Tumbleweeds")
    ''' <summary>
    ''' Number of particle slots owned by each emitter.
    ''' </summary>
    Dim MaxPart As Integer = 2000

    'NOTE: These 3 values equal to the maximum number of objects active at one time
    Dim MaxEmit As Integer = 100
    ''' <summary>
    ''' Emitters actually moved and drawn, from 0 up to CurMaxE - 1; Timer1_Tick raises or lowers it
    ''' from the frame time, never above MaxEmit.
    ''' </summary>
    Dim CurMaxE As Integer = MaxEmit
    ''' <summary>
    ''' Count of particle slots drawn per frame, always MaxPart times the active emitter count.
    ''' </summary>
    Dim totpart As Integer = MaxPart * MaxEmit


    ''' <summary>
    ''' Flat pool where emitter i owns slots i*MaxPart up to (i+1)*MaxPart, so the first totpart
    ''' slots belong exactly to the active emitters.
    ''' </summary>
    Dim Particles(MaxPart * MaxEmit) As Particle
    ''' <summary>
    ''' Shared scratch value set per particle in Make_Particle: 40 normally, or random 100 to 999
    ''' while mode is on.
    ''' </summary>
    Dim Pspread As Integer = 40
    Dim Emits(MaxEmit) As Emitter
    Dim Rng As New Random()

    Dim Swidth, Sheight As Integer  'Screen size
    Dim Bigarray() As Integer       'Screen image data
    Dim Blendv As Integer = CInt(Rkey.GetValue("trans", 160)) 'Blend ammount for Alpha blending
    Dim bmp As Bitmap           'Bitmap shown in the picture box
    Dim Size_array As Integer       'Size of array
    Dim screencenter As Vector3     'Screen center
    Dim cam As Vector3              'Camera position
    Dim camtarget As Vector3        'Camera target
    Dim picbox As New PictureBox()  'Picture Box

    Dim D_speed As New Stopwatch        'Diagnostic stopwatch
    ''' <summary>
    ''' Set for one Timer2 tick at a time; while set, respawned clouds become type 1 with a wide
    ''' spread and particle velocities decay each frame.
    ''' </summary>
    Dim mode As Boolean = False

    ''' <summary>
    ''' Stored as a negative number, and the speed trackbar shows its negation; a more negative
    ''' value shifts each emitter's Z velocity further toward the camera.
    ''' </summary>
    Dim speed As Integer = CInt(Rkey.GetValue("spee", -50))  'General speed of objects


    ''' <summary>
    ''' Location is the spawn point and never changes after setup; Rcenter is the moving cloud
    ''' centre; Angle is the per-tick rotation in radians; Type picks the cloud shape (0 sphere
    ''' shell, 1 filled sphere, otherwise cube).
    ''' </summary>
    Structure Emitter
        Public Type As Integer
        Public Location As Vector3
        Public Rcenter As Vector3
        Public Velocity As Vector3
        Public Size As Integer
        Public Angle As Vector3
        Public PStart As Integer
        Public PEnd As Integer
    End Structure

    ''' <summary>
    ''' Colour is packed ARGB, but Pixel keeps only its red, green and blue bytes.
    ''' </summary>
    Structure Particle
        Public Location As Vector3
        Public Velocity As Vector3
        Public Accelerate As Vector3
        Public Size As Integer
        Public Colour As Integer
    End Structure

    ''' <summary>
    ''' Picks the run style from the first command-line argument, then sets up the screen, emitters
    ''' and timers. With "c" the settings window is shown, "p" exits at once, "s" runs as a
    ''' screensaver, and no argument also shows settings. Because "s" is tested last, it wins over
    ''' "c".
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim RunMode() As String
        Dim Visapp As Boolean = False

        RunMode = Environment.GetCommandLineArgs()

        ' Index 0 of GetCommandLineArgs is the program path, so any argument is at index 1.
        If RunMode.Length > 1 Then
            If InStr(RunMode(1), "c") > 0 Then
                Visapp = True
            End If

            If InStr(RunMode(1), "p") > 0 Then
                End
            End If

            If InStr(RunMode(1), "s") > 0 Then
                Visapp = False

            End If
        Else
            Visapp = True
        End If

        Array.Clear(RunMode, 0, RunMode.Length)

        ' CheckBox1 unchecked is the screensaver state that Timer1_Tick and Form1_KeyPress test to
        ' quit on mouse or key input.
        If Visapp = False Then
            CheckBox1.Checked = False
            Config()
            Prefrences.Timer1.Enabled = False
            Cursor.Hide()


        Else
            Config()
            ' Config has just attached the key handler, so removing it here keeps key presses on
            ' the picture box from ending the settings view.
            RemoveHandler picbox.KeyPress, AddressOf Form1_KeyPress
            TopMost = False
            CheckBox1.Checked = True
            Prefrences.Visible = True
            Prefrences.TopMost = True


        End If

        ' Baseline cursor position for the mouse-move exit test in Timer1_Tick.
        Mousey = Cursor.Position
        Randomize()
        Setup_Particlesystem()

        Timer1.Enabled = True
        Timer1.Start()
        Timer2.Enabled = True
        Timer2.Start()
    End Sub

    Dim Mousey As Point

    ''' <summary>
    ''' In screensaver state this checks for mouse movement; in settings state it reads speed and
    ''' emitter limit from the Prefrences trackbars. It then renders one frame and adapts the
    ''' emitter count to the measured time.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Dim nwMousey As Point = Cursor.Position
        '////CONFIG///////////////////////////////////////////////////////////////////

        If CheckBox1.Checked = False Then
            ' Only a jump of more than 10 pixels on either axis since the last tick quits, and the
            ' baseline moves each tick, so slow drift is tolerated.
            If (System.Math.Abs(Mousey.X - nwMousey.X) > 10) OrElse (System.Math.Abs(Mousey.Y - nwMousey.Y) > 10) Then
                Ender()
            Else
                Mousey = nwMousey
            End If
        Else
            speed = Prefrences.TrackBar1.Value * -1
            MaxEmit = Prefrences.TrackBar3.Value
        End If

        ' Removing the handler before re-adding it at the end of the tick keeps exactly one
        ' subscription attached, rather than one more per tick.
        RemoveHandler picbox.Click, AddressOf Form1_Click

        Blendv = Prefrences.TrackBar2.Value

        If CheckBox1.Checked Then
            MaxEmit = Prefrences.TrackBar3.Value
        End If
        ' Lowering the limit in settings takes effect at once instead of waiting for the timing
        ' loop.
        If CurMaxE > MaxEmit Then
            CurMaxE = MaxEmit
        End If

        '//MAIN CODE////////////////////////////////////////////////////////////////
        D_speed.Start()
        Move_Cam()
        Mover()
        Draw_Particles()
        MakeBMP()
        D_speed.Stop()

        Dim Dtime As Double = D_speed.Elapsed.TotalMilliseconds

        ' Aims at about 30 ms per frame: under 29 ms one emitter is added, over 31 ms one is
        ' removed, but never below 15. For example, at 35 ms with 40 emitters the count drops to
        ' 39.
        If CurMaxE < MaxEmit AndAlso Dtime < 29 Then
            CurMaxE += 1
        End If
        If CurMaxE > 15 AndAlso Dtime > 31 Then
            CurMaxE -= 1
        End If
        ' For example, 20 active emitters means 40,000 particle slots are drawn next frame.
        totpart = MaxPart * CurMaxE

        Label1.Text = String.Format("Frame Time (ms): {0:n2}{1}Potential FPS: {2:n2}{3}{4} objects", Dtime, vbCrLf, (1000 / Dtime), vbCrLf, CurMaxE)
        D_speed.Reset()

        AddHandler picbox.Click, AddressOf Form1_Click
    End Sub
    ''' <summary>
    ''' When mode is on it is always cleared on the next tick; otherwise it turns on with a 50%
    ''' chance, so each burst lasts one tick.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        If mode = True Then
            mode = False
            Exit Sub
        End If
        If Rng.Next(2) = 1 Then
            mode = True
        End If
    End Sub


    ''' <summary>
    ''' Loads the emitter limit and sizes the form, bitmap and pixel buffer to the virtual screen
    ''' spanning all monitors. It also centres the camera and attaches the picture box. It must run
    ''' before Setup_Particlesystem and the timers, since drawing relies on Swidth, Sheight,
    ''' Bigarray and bmp.
    ''' </summary>
    Private Sub Config()



        MaxEmit = CInt(Rkey.GetValue("emits", 50))
        Prefrences.TrackBar3.Value = MaxEmit
        Prefrences.TrackBar1.Value = speed * -1
        CurMaxE = MaxEmit

        '/////FORM SETTING//////////////////////////////////////////////////////////
        Me.BackColor = Color.Black

        Swidth = SystemInformation.VirtualScreen.Width
        Sheight = SystemInformation.VirtualScreen.Height

        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None

        Me.Width = Swidth
        Me.Height = Sheight

        bmp = New System.Drawing.Bitmap(Swidth, Sheight, System.Drawing.Imaging.PixelFormat.Format32bppRgb)
        '////MISC////////////////////////////////////////////////////////////////////
        Me.Left = 0
        Me.Top = 0

        ' One Integer per pixel, row-major, indexed as x + y * Swidth, which matches the 32-bit
        ' bitmap row layout copied in MakeBMP.
        Size_array = (Swidth * Sheight)
        Array.Resize(Bigarray, Size_array) 'Damn this is fast
        screencenter.X = Swidth >> 1
        screencenter.Y = Sheight >> 1

        ' The camera stays at Z = 2000; only X and Y move in Move_Cam.
        screencenter.Z = 2000
        cam.X = Swidth >> 1
        cam.Y = Sheight >> 1
        cam.Z = 2000

        camtarget = cam


        '/////PICTUREBOX///////////////////////////////////////////////////////////////
        picbox.Top = 0
        picbox.Width = Swidth
        picbox.Height = Sheight
        picbox.WaitOnLoad = False
        picbox.Parent = Me

        AddHandler picbox.KeyPress, AddressOf Form1_KeyPress

        ' Adds the picture box to the form only the first time it is created.
        If picbox.Created = False Then
            Me.Controls.Add(picbox)
        End If

        Me.TopMost = True
        Prefrences.TrackBar2.Value = Blendv

    End Sub


    '******************************Particle System***************************************
    Sub Setup_Particlesystem()
        ' Initialises all 100 emitters and their particle clouds, whether or not they are active
        ' yet.
        Dim dz As Integer
        Dim i As Integer
        Dim j As Integer

        For i = 0 To 99
            ' Each emitter owns the MaxPart slots from PStart up to, not including, PEnd.
            Emits(i).PStart = i * MaxPart
            Emits(i).PEnd = Emits(i).PStart + MaxPart
            '///////////////////////////////////////////
            Emits(i).Location = New Vector3(Rng.Next(-20000, +20000), Rng.Next(-18000, +18000), Rng.Next(250000, 550000))
            ' With the default speed of -50 this gives dz between -2050 and -301, so Z velocity
            ' lies between 2*dz and dz, for example -2000 to -1001 when dz is -1000.
            dz = Rng.Next(-2000 + speed, -250 + speed) 'SPEED
            Emits(i).Velocity = New Vector3(Rng.Next(-15, +16), Rng.Next(-15, +16), Rng.Next(dz * 2, dz))
            Emits(i).Type = Rng.Next(3)
            ' NextDouble is below 1, so Mod 0.05 keeps each rotation rate in [0, 0.05) radians per
            ' tick; the sign of all three is then flipped together half the time.
            Emits(i).Angle = New Vector3(Rng.NextDouble() Mod 0.05, Rng.NextDouble() Mod 0.05, Rng.NextDouble() Mod 0.05)
            If Rng.Next(2) = 1 Then
                Emits(i).Angle *= -1
            End If
            ' The cloud centre starts at the spawn point so that particles placed around Location
            ' rotate about their own centre.
            Emits(i).Rcenter = Emits(i).Location

        Next

        For j = 0 To 99
            Make_Particle(j)
        Next
    End Sub

    ''' <summary>
    ''' Fills this emitter's slots from PStart up to PEnd with a new cloud around its spawn point.
    ''' Each particle's start offset doubles as its outward velocity, and Type picks the shape. The
    ''' return value is always 0.
    ''' </summary>
    Function Make_Particle(ems As Integer) As Integer
        ' One colour is shared by the whole cloud; the random top byte is never used for blending.
        Dim col As Integer = (Rng.Next(16, 256) << 24) + (Rng.Next(256) << 16) + (Rng.Next(256) << 8) + Rng.Next(256)
        Dim pdx As Integer
        For pdx = Emits(ems).PStart To Emits(ems).PEnd - 1
            ' Mode is checked per particle, so if it changes during the loop a single cloud can
            ' mix both styles.
            If mode Then
                Emits(ems).Type = 1
                Pspread = Rng.Next(100, 1000)
            Else
                Pspread = 40
            End If
            Select Case Emits(ems).Type
                Case 0
                    Particles(pdx).Velocity = RandValue_Sphere1(Vector3.Zero, Pspread)
                Case 1
                    Particles(pdx).Velocity = RandValue_Sphere2(Vector3.Zero, Pspread)
                    If mode Then
                        ' Because + binds tighter than <<, each byte is a base plus the emitter
                        ' index, for example 128+ems for the top byte and 32+ems for the others,
                        ' so each emitter gets its own grey-blue tint.
                        col = (128 + ems << 24) + (32 + ems << 16) + (32 + ems << 8) + (ems + 32) 'The square makes this pretty dirty raw
                    End If
                Case Else
                    Particles(pdx).Velocity = RandValue_Cube(Vector3.Zero, Pspread)
            End Select
            ' Placing each particle at spawn point plus velocity matches Mover resetting Rcenter
            ' to Location, so the cloud starts centred on Rcenter.
            Particles(pdx).Location = Emits(ems).Location + Particles(pdx).Velocity
            Particles(pdx).Size = Rng.Next(8, 65)
            Particles(pdx).Colour = col
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Advances each active emitter and every particle in its slots by one tick, respawning a cloud
    ''' once its centre passes the camera plane.
    ''' </summary>
    Sub Mover()
        Dim emt As Integer
        For emt = 0 To CurMaxE - 1

            ' Particles also get the emitter velocity below, so Rcenter keeps tracking the centre
            ' of the cloud.
            Emits(emt).Rcenter += Emits(emt).Velocity
            ' Z falls every tick, and below 1 the cloud has passed the camera; it restarts at its
            ' spawn point with a new velocity (up to 3*dz here rather than 2*dz) and a new shape.
            If Emits(emt).Rcenter.Z < 1 Then
                Dim dz As Integer = Rng.Next(-2000 + speed, -250 + speed)
                Emits(emt).Velocity = New Vector3(Rng.Next(-15, +16), Rng.Next(-15, +16), Rng.Next(dz * 3, dz))
                Emits(emt).Rcenter = Emits(emt).Location

                Emits(emt).Type = Rng.Next(3)
                Make_Particle(emt)
            End If

            ' Each particle index in this range touches only its own slot, so the iterations are
            ' independent of one another.
            Parallel.For(Emits(emt).PStart, Emits(emt).PEnd, Sub(prt As Integer)
                                                                 Particles(prt).Location += Emits(emt).Velocity
                                                                 Particles(prt).Location += Particles(prt).Velocity
                                                                 ' Rotating both position about the cloud centre and
                                                                 ' velocity about the origin makes the whole cloud
                                                                 ' spin steadily by Angle each tick.
                                                                 Particles(prt).Location = Rotate_point(Particles(prt).Location, Emits(emt).Rcenter, Emits(emt).Angle)
                                                                 Particles(prt).Velocity = Rotate_point(Particles(prt).Velocity, Vector3.Zero, Emits(emt).Angle)
                                                                 If mode Then
                                                                     ' Shrinks outward speed by 5% per tick while mode
                                                                     ' lasts, pulling the spread back in.
                                                                     Particles(prt).Velocity *= 0.95F
                                                                 End If
                                                             End Sub)
        Next

    End Sub


    ''' <summary>
    ''' Rotates a point about CenterPoint by translating it to the origin, applying q * v *
    ''' conjugate(q), and translating back. Radians.X is yaw (about the Y axis), Y is pitch and Z is
    ''' roll.
    ''' </summary>
    Public Shared Function Rotate_point(ByVal Vect As Vector3, ByVal CenterPoint As Vector3, ByVal Radians As Vector3) As Vector3
        Vect -= CenterPoint

        ' Create a quaternion using the yaw, pitch and roll you want.
        Dim Quat As Quaternion = Quaternion.CreateFromYawPitchRoll(Radians.X, Radians.Y, Radians.Z)

        '' Create a quaternion to represent the point, with W being 1. (stays 1)
        '' Rotate the point.
        Dim Quat_Result As Quaternion = Quat * New Quaternion(Vect, 1.0F) * Quaternion.Conjugate(Quat)

        ' The rotated coordinates are the vector part of the product; W is dropped.
        Vect.X = Quat_Result.X
        Vect.Y = Quat_Result.Y
        Vect.Z = Quat_Result.Z

        '' Translate back. then return the new 3d point
        Vect += CenterPoint

        Return Vect
    End Function

    ''' <summary>
    ''' Projects each drawn particle and paints it as nested discs into Bigarray; only particles
    ''' more than 2000 units beyond |cam.Z| are drawn.
    ''' </summary>
    Sub Draw_Particles()

        Parallel.For(0, totpart, Sub(pt As Integer)
                                     Dim temloc As Vector3 = Particles(pt).Location 'THIS IS **FUGLY AND DIRTY**
                                     Dim temploc1 As Vector3 = temloc
                                     Dim index As Integer 'for the random radius circles

                                     If temloc.Z > (Math.Abs(cam.Z) + 2000) Then

                                         ' Projecting a second point offset by Size gives the
                                         ' on-screen radius. Because cam.Z - Z is negative here,
                                         ' the X difference comes out positive: Size 64 at Z 6000
                                         ' gives 2000*64/4000 = 32 pixels, but at Z 130000 only 1.
                                         temploc1.X += Particles(pt).Size
                                         temploc1.Y += Particles(pt).Size

                                         temploc1 = Perspective(temploc1, cam)
                                         temloc = Perspective(temloc, cam)
                                         ' Drawing discs at radii r, r-2 and so on down to 0
                                         ' blends the inner area many times, so the centre is more
                                         ' strongly coloured than the rim.
                                         For index = CInt(temloc.X - temploc1.X) To 0 Step -2
                                             Circles(CInt(temloc.X), CInt(temloc.Y), index, Particles(pt).Colour)
                                         Next index
                                     End If
                                 End Sub)
    End Sub

    ''' <summary>
    ''' Pinhole projection toward the camera: X becomes campos.Z*(X-campos.X)/(campos.Z-Z)+campos.X,
    ''' using integer division, and the same is done for Y. Z is returned unchanged.
    ''' </summary>
    Public Shared Function Perspective(loc As Vector3, campos As Vector3) As Vector3
        loc.X = (campos.Z * (loc.X - campos.X))
        loc.X \= (campos.Z - loc.Z)
        loc.X += campos.X
        loc.Y = (campos.Z * (loc.Y - campos.Y))
        loc.Y \= (campos.Z - loc.Z)
        loc.Y += campos.Y
        Return loc
    End Function

    ''' <summary>
    ''' Fills a disc column by column, with each column's half-height from sqrt(r^2 - x^2), blending
    ''' every pixel through Pixel.
    ''' </summary>
    Sub Circles(xpos As Integer, ypos As Integer, radius As Integer, tc As Integer)
        Dim ix, tmp As Integer
        ' Any disc touching or crossing an edge is skipped entirely, which keeps every index
        ' computed below inside Bigarray.
        If (xpos + radius >= Swidth) Or (xpos - radius <= 0) Then Exit Sub
        If (ypos + radius >= Sheight) Or (ypos - radius <= 0) Then Exit Sub
        For ix = -radius To radius
            tmp = CInt(Int(Math.Sqrt((radius * radius) - (ix * ix))))
            Dim iy As Integer
            Dim location As Integer
            For iy = -tmp To tmp
                location = ix + xpos + ((iy + ypos) * Swidth)
                Pixel(location, tc)
            Next
        Next ix
    End Sub

    ''' <summary>
    ''' Blends the colour into one buffer pixel as new = tc + (old - tc) * Blendv / 256. For
    ''' example, with Blendv 160 the result is about 37.5% new colour and 62.5% old. Red and blue
    ''' share one mask because the 8-bit gap between them absorbs the scaled difference; green is
    ''' done separately.
    ''' </summary>
    Sub Pixel(location As Integer, tcol As Integer) 'This is REALLY SLOW!!!
        Dim rbtest As UInt32 = tcol And &HFF00FF
        Dim gtest As Integer = tcol And &HFF00
        'compose both bands color values with TC color value
        rbtest = CUInt(rbtest + ((((Bigarray(location) And &HFF00FF) - rbtest) * Blendv) >> 8))
        gtest = gtest + ((((Bigarray(location) And &HFF00) - gtest) * Blendv) >> 8)
        ' The top byte is cleared, so the buffer holds only RGB.
        Bigarray(location) = (rbtest And &HFF00FF) Or (gtest And &HFF00)
    End Sub

    ''' <summary>
    ''' Copies the whole pixel buffer into the bitmap in one block, shows it, then clears the buffer
    ''' so the next frame starts from black.
    ''' </summary>
    Sub MakeBMP() 'oh my god its so fast but still slow as hell

        Dim rect As New Rectangle(0, 0, Swidth, Sheight)
        ' Lock the bitmap's bits.  
        Dim bmpData As System.Drawing.Imaging.BitmapData = bmp.LockBits(rect, Drawing.Imaging.ImageLockMode.WriteOnly, bmp.PixelFormat)
        ' Get the address of the first line.
        Dim ptr As IntPtr = bmpData.Scan0
        System.Runtime.InteropServices.Marshal.Copy(Bigarray, 0, ptr, Size_array)
        '  copy to the pointer!
        bmp.UnlockBits(bmpData)

        picbox.Image = bmp
        ' Clearing after the copy is what keeps blended discs from piling up across frames.
        Array.Clear(Bigarray, 0, Size_array)
    End Sub

    ''' <summary>
    ''' Points a random vector in the ±5000 cube outward to length scaler, so all type-0 particles
    ''' start on a shell of radius scaler.
    ''' </summary>
    Function RandValue_Sphere1(direc As Vector3, scaler As Integer) As Vector3
        direc.X += Rng.Next(-5000, 5000 + 1)
        direc.Y += Rng.Next(-5000, 5000 + 1)
        direc.Z += Rng.Next(-5000, 5000 + 1)
        direc = Vector3.Normalize(direc)
        direc = Vector3.Multiply(direc, scaler)
        Return direc
    End Function

    ''' <summary>
    ''' Same random direction as RandValue_Sphere1, but the length is random from 0 to scaler, which
    ''' fills the ball.
    ''' </summary>
    Function RandValue_Sphere2(direc As Vector3, scaler As Integer) As Vector3
        direc.X += Rng.Next(-5000, 5000 + 1)
        direc.Y += Rng.Next(-5000, 5000 + 1)
        direc.Z += Rng.Next(-5000, 5000 + 1)
        direc = Vector3.Normalize(direc)
        direc = Vector3.Multiply(direc, Rng.Next(scaler + 1))
        Return direc
    End Function
    ''' <summary>
    ''' Adds a random offset of up to ±scaler on each axis.
    ''' </summary>
    Function RandValue_Cube(direc As Vector3, scaler As Integer) As Vector3
        Dim olddirec As Vector3 = direc
        direc.X += Rng.Next(-scaler, scaler + 1)
        direc.Y += Rng.Next(-scaler, scaler + 1)
        direc.Z += Rng.Next(-scaler, scaler + 1)
        ' Offsets shorter than half of scaler are doubled, which thins the core. For example, with
        ' scaler 40, (5,5,5) has length about 8.7, which is under 20, so it becomes (10,10,10).
        If Vector3.Distance(direc, olddirec) < scaler >> 1 Then
            direc *= 2.0F
        End If

        Return direc
    End Function

    ''' <summary>
    ''' Eases the camera 1% of the way to its target each tick. Once it is within 32 pixels on both
    ''' X and Y, it picks a new target within a third of the screen size around the centre. The
    ''' camera starts on its target, so the first tick only picks a target.
    ''' </summary>
    Sub Move_Cam()

        If ((System.Math.Abs(cam.X - camtarget.X) < 32) AndAlso (System.Math.Abs(cam.Y - camtarget.Y) < 32)) Then
            camtarget.X = screencenter.X + Rng.Next(-screencenter.X \ 3, screencenter.X \ 3)
            camtarget.Y = screencenter.Y + Rng.Next(-screencenter.Y \ 3, screencenter.Y \ 3)
        Else
            cam = Vector3.Lerp(cam, camtarget, 0.01)
        End If

    End Sub

    ''' <summary>
    ''' Any click on the form or the picture box ends the program, in both screensaver and settings
    ''' state.
    ''' </summary>
    Private Sub Form1_Click(sender As Object, e As EventArgs) Handles Me.Click, Me.MouseClick
        Ender()
    End Sub

    ''' <summary>
    ''' Keys end the program only in the screensaver state.
    ''' </summary>
    Private Sub Form1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        If CheckBox1.Checked = False Then Ender()
    End Sub

    ''' <summary>
    ''' Stops both timers before ending the process so no further frame runs.
    ''' </summary>
    Sub Ender()
        Timer1.Stop()
        Timer2.Stop()
        End

    End Sub
End Class
