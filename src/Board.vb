' Runs an emulator in the chosen file's folder, moves its window off-screen and shows a live copy
' of its picture in this form. Load extracts the emulator and its support files from resources,
' starts it, finds its window and sizes both bitmaps and the form from that window's rectangle. A
' timer then repeatedly captures the off-screen window, mirrors most of it horizontally and shows
' the result in Frame. The timer also copies the emulator's minimized state and closes the form
' once the window is gone. Focus goes back to the emulator after key presses and drags, and
' closing kills it and deletes the extracted files.
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging

Public Class Board

    ''' <summary>
    ''' Drag state for the Caption strip: MovePoint is where the mouse grabbed it, and MoveBoolean
    ''' is true between mouse down and mouse up.
    ''' </summary>
    Private MovePoint As New Point
    Private MoveBoolean As Boolean

    ''' <summary>
    ''' Receives the return value of the native calls, but only the GetWindowRect result in the
    ''' timer is ever checked.
    ''' </summary>
    Private WinAPIs_Boolean As Boolean
    Private DOSBox_Handle As IntPtr = Nothing
    Private DOSBox_Rect As New WinAPIs.Rect

    ''' <summary>
    ''' These are 10x10 placeholders that Load replaces. DOSBox_Bitmap then holds the whole emulator
    ''' window and Frame_Bitmap only its client area.
    ''' </summary>
    Private DOSBox_Bitmap As New Bitmap(10, 10)
    Private Frame_Bitmap As New Bitmap(10, 10)
    Private graph As Graphics

    ''' <summary>
    ''' These system metrics are used to strip the caption and borders from the captured window
    ''' image.
    ''' </summary>
    Private CaptionHeight As Integer = SystemInformation.CaptionHeight
    Private BorderThickness As Size = SystemInformation.FixedFrameBorderSize

    Private Sub Board_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Keeps only the name part of the previous path, so the dialog opens with just a file name
        ' filled in.
        OpenDlg.FileName = My.Computer.FileSystem.GetName(OpenDlg.FileName)
        OpenDlg.ShowDialog()

        If My.Computer.FileSystem.FileExists(OpenDlg.FileName) Then

            ' Relative paths here and in FormClosing resolve against the chosen file's folder.
            My.Computer.FileSystem.CurrentDirectory = My.Computer.FileSystem.GetParentPath(OpenDlg.FileName).ToLower
            ' Writes the emulator, its config, the mapper file and the DLLs next to the chosen
            ' file, overwriting any existing copies.
            My.Computer.FileSystem.WriteAllBytes("DOSBox.exe", My.Resources.RunDOSBox, False)
            My.Computer.FileSystem.WriteAllBytes("DOSBox.conf", My.Resources.dosbox, False)
            My.Computer.FileSystem.WriteAllText("mapperFX.map", My.Resources.mapper, False)
            My.Computer.FileSystem.WriteAllBytes("sdl.dll", My.Resources.SDL, False)
            My.Computer.FileSystem.WriteAllBytes("sdl_net.dll", My.Resources.SDL_net, False)
            ' Waits at most 1500 ms for the emulator process before searching for its window.
            Shell("DOSBox.exe -noconsole", AppWinStyle.MinimizedFocus, True, 1500)

            Dim DOSBoxProcess() As Process = Process.GetProcessesByName("DOSBox")
            ' Takes the first process named DOSBox and finds its window through that process's
            ' main window title.
            DOSBox_Handle = WinAPIs.FindWindow(Nothing, DOSBoxProcess(0).MainWindowTitle)
            WinAPIs.SendMessage(DOSBox_Handle, 128, 0, New System.Drawing.Icon(My.Resources.logo, 64, 64).Handle)
            WinAPIs_Boolean = WinAPIs.GetWindowRect(New Runtime.InteropServices.HandleRef(DOSBox_Handle, DOSBox_Handle), DOSBox_Rect)
            ' Moves the window left of and below the screen, so it keeps running out of sight
            ' while the timer copies its picture.
            WinAPIs_Boolean = WinAPIs.SetWindowPos(DOSBox_Handle, 1, -DOSBox_Rect.Width - 100, My.Computer.Screen.Bounds.Height + 100, DOSBox_Rect.Width, DOSBox_Rect.Height, 4)

            DOSBox_Bitmap = New Bitmap(DOSBox_Rect.Width, DOSBox_Rect.Height)
            ' This is the client area size. For example, a 656x438 window with 3-pixel borders and
            ' a 22-pixel caption gives 650x410 (656-6 wide, 438-22-6 high).
            Frame_Bitmap = New Bitmap(DOSBox_Rect.Width - 2 * BorderThickness.Width, DOSBox_Rect.Height - CaptionHeight - 2 * BorderThickness.Height)

            ' The extra 4 and 34 match Frame's offset of (2, 32) and the form's 2-pixel margins,
            ' so Frame is exactly Frame_Bitmap's size.
            Me.Size = New Size(Frame_Bitmap.Width + 4, Frame_Bitmap.Height + 34)
            ' Capture starts only after both bitmaps have their real sizes.
            PoPTimer.Enabled = True

            WinAPIs_Boolean = WinAPIs.SetForegroundWindow(DOSBox_Handle)

        Else

            End

        End If

    End Sub

    Private Sub Board_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Keys pressed while this form has focus are not passed on, so focus moves to the emulator
        ' and the following keys reach it.
        WinAPIs_Boolean = WinAPIs.SetForegroundWindow(DOSBox_Handle)
    End Sub

    Private Sub PoPTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PoPTimer.Tick

        WinAPIs_Boolean = WinAPIs.GetWindowRect(New Runtime.InteropServices.HandleRef(DOSBox_Handle, DOSBox_Handle), DOSBox_Rect)
        ' When the emulator window is gone, the rect call fails. Closing here runs the cleanup in
        ' FormClosing, and nothing more is drawn.
        If Not WinAPIs_Boolean Then Me.Close() : Exit Sub

        ' Windows places minimized windows at (-32000, -32000), so this detects a minimized
        ' emulator and minimizes the form to match.
        If DOSBox_Rect.Left = -32000 AndAlso DOSBox_Rect.Top = -32000 Then
            Me.WindowState = FormWindowState.Minimized
        Else

            Me.WindowState = FormWindowState.Normal

            graph = Graphics.FromImage(DOSBox_Bitmap)
            ' PrintWindow draws the window into the bitmap even though it is off-screen. The whole
            ' image is overwritten on each tick, so the previous tick's flip does not carry over.
            WinAPIs_Boolean = WinAPIs.PrintWindow(DOSBox_Handle, graph.GetHdc(), 0)
            graph.ReleaseHdc()
            graph.Dispose()

            graph = Graphics.FromImage(Frame_Bitmap)

            ' Copies the bottom strip unmirrored, before the flip, and the source offset skips the
            ' window's caption and border. With a height of 410 the strip starts at row 394 (393.6
            ' rounded), and its 0.4 height runs past the bitmap, so only the remaining rows are
            ' drawn.
            graph.DrawImage(DOSBox_Bitmap, New Rectangle(0, Frame_Bitmap.Height * 0.96, Frame_Bitmap.Width, Frame_Bitmap.Height * 0.4), New Rectangle(BorderThickness.Width, CaptionHeight + BorderThickness.Height + Frame_Bitmap.Height * 0.96, Frame_Bitmap.Width, Frame_Bitmap.Height * 0.4), GraphicsUnit.Pixel)

            ' The flip happens in place on DOSBox_Bitmap. Everything drawn from it after this line comes
            ' out mirrored.
            DOSBox_Bitmap.RotateFlip(RotateFlipType.RotateNoneFlipX)

            ' Fills the rows above the strip with the mirrored image. The border offset still
            ' lines up on the flipped bitmap because the left and right borders are equally wide.
            graph.DrawImage(DOSBox_Bitmap, New Rectangle(0, 0, Frame_Bitmap.Width, Frame_Bitmap.Height * 0.96), New Rectangle(BorderThickness.Width, CaptionHeight + BorderThickness.Height, Frame_Bitmap.Width, Frame_Bitmap.Height * 0.96), GraphicsUnit.Pixel)

            graph.Dispose()

            ' The same Frame_Bitmap object is assigned on every tick and drawn over in place.
            Frame.Image = Frame_Bitmap

        End If

    End Sub

    Private Sub Board_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Stops the timer first, so no capture runs against a window that is about to be killed.
        PoPTimer.Enabled = False

        Try

            Dim DOSBoxProcess() As Process = Process.GetProcessesByName("DOSBox")
            ' The emulator, if it still runs, is killed and waited for first, because its exe and
            ' DLLs cannot be deleted while it runs. Any failure skips the remaining deletes silently.
            If DOSBoxProcess.Length > 0 Then
                DOSBoxProcess(0).Kill()
                DOSBoxProcess(0).WaitForExit()
            End If
            ' Deletes the files written in Load, relative to the folder that Load set as current.
            My.Computer.FileSystem.DeleteFile("DOSBox.exe", FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
            My.Computer.FileSystem.DeleteFile("DOSBox.conf", FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
            My.Computer.FileSystem.DeleteFile("mapperFX.map", FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
            My.Computer.FileSystem.DeleteFile("sdl.dll", FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
            My.Computer.FileSystem.DeleteFile("sdl_net.dll", FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)

        Catch ex As Exception
            'Nothing to do
        End Try

    End Sub

    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        ' Closing runs FormClosing, which kills the emulator and removes its files.
        Me.Close()
    End Sub

    Private Sub Caption_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Caption.MouseDown
        MoveBoolean = True
        ' e.Location is relative to Caption, which moves with the form, so its offset from the
        ' grab point is how far the form must move.
        MovePoint = e.Location
        Caption.Cursor = Cursors.SizeAll
    End Sub

    Private Sub Caption_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Caption.MouseMove
        If MoveBoolean Then Me.Location += (e.Location - MovePoint)
    End Sub

    Private Sub Caption_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Caption.MouseUp
        MoveBoolean = False
        Caption.Cursor = Cursors.Default
        ' Hands focus back to the emulator after a drag.
        WinAPIs_Boolean = WinAPIs.SetForegroundWindow(DOSBox_Handle)
    End Sub

    Private Sub Minimize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Minimize.Click
        ' Minimizes only the emulator window; the timer then sees its minimized position and
        ' minimizes this form as well.
        WinAPIs_Boolean = WinAPIs.ShowWindow(DOSBox_Handle, AppWinStyle.MinimizedNoFocus)
    End Sub

    Private Sub AboutButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutButton.Click
        ' Shows a fixed information box and changes no state.
        MsgBox("PoP Overall - Version 1.0" & vbCrLf & vbCrLf & _
            "It is a tool to hack DOSBox to change PoP game output." & vbCrLf & _
            "It is valid for PoP1 and PoP2 games with all their versions." & vbCrLf & vbCrLf & _
            "Designed by: Sample Author (sampledev)" & vbCrLf & _
            "August 2013", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "About")
    End Sub

End Class
