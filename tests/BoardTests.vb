' The jobs of ../shared/JOBS.md, each tried on the program as the README starts it, with the
' stand-ins of stubs/: a Prince.exe in a new lower-case folder is chosen in the open dialog.
Public Class BoardTests
    Implements IDisposable

    ''' <summary>
    ''' Four levels up from the test binary's folder, where OpenDialog expects run.sh.
    ''' </summary>
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
    ''' <summary>
    ''' Files a launch must add beside Prince.exe; the close test expects all of them gone again.
    ''' </summary>
    Private Shared ReadOnly Written() As String = {"DOSBox.exe", "DOSBox.conf", "mapperFX.map", "sdl.dll", "sdl_net.dll"}

    ''' <summary>
    ''' A GUID in "N" form is 32 lower-case hex digits, so each test instance gets its own
    ''' lower-case folder.
    ''' </summary>
    Private ReadOnly Game As String = Path.Combine(Path.GetTempPath(), "pop-overall-" & Guid.NewGuid().ToString("N"))
    Private Program As Process
    Private BoardWindow As String
    Private Emulator As String

    Public Sub New()
        Directory.CreateDirectory(Game)
        ' An empty file is enough, because only its path is typed into the dialog.
        File.WriteAllBytes(Path.Combine(Game, "Prince.exe"), New Byte() {})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Program IsNot Nothing AndAlso Not Program.HasExited Then Program.Kill()
        ' The emulator is found by process name, because killing Program does not end it; this
        ' ends every DOSBox on the machine.
        For Each Running As Process In Process.GetProcessesByName("DOSBox")
            Running.Kill()
        Next
        Directory.Delete(Game, True)
    End Sub

    <Fact()> _
    Public Sub Start_ShowsTheOpenDialog_AndCancelEndsTheProgram()
        Dim Dialog As String = OpenDialog()
        ' Escape cancels the dialog; the program must then exit and leave the folder holding only
        ' Prince.exe.
        Run("xdotool", "key --window " & Dialog & " Escape")
        Assert.True(Program.WaitForExit(15000))
        Assert.Equal(New String() {"Prince.exe"}, Directory.GetFiles(Game).Select(AddressOf Path.GetFileName))
    End Sub

    <Fact()> _
    Public Sub Launch_WritesTheFiles_StartsTheEmulatorThere_HidesIt_AndSizesBoardToTheCapture()
        Launch()
        For Each Name As String In Written
            Assert.True(File.Exists(Path.Combine(Game, Name)), Name)
        Next
        ' The /proc cwd link gives the emulator's working directory, and Single also requires
        ' exactly one DOSBox to be running.
        Assert.Equal(Game, Run("readlink", "/proc/" & Process.GetProcessesByName("DOSBox").Single().Id & "/cwd"))
        Dim Hidden As Rectangle = Place(Emulator)
        Dim Display() As String = Run("xdotool", "getdisplaygeometry").Split(" "c)
        ' Display(1) is the screen height, so the window sits fully off-screen: a 656-pixel-wide
        ' window on a 1024x768 display is expected at (-756, 868).
        Assert.Equal(New Point(-Hidden.Width - 100, CInt(Display(1)) + 100), Hidden.Location)
        Assert.Contains("64 x 64", Run("xprop", "-id " & Emulator & " _NET_WM_ICON"))
        Dim Border As Size = SystemInformation.FixedFrameBorderSize
        ' Board's size is the emulator's client area plus Board's own chrome: 4 wider for two
        ' 2-pixel margins and 34 taller for the 32-pixel top band and the 2-pixel bottom margin;
        ' with borders 3, caption 23 and a 646x506 emulator, that gives 644x511.
        Assert.Equal(New Size(Hidden.Width - 2 * Border.Width + 4, Hidden.Height - SystemInformation.CaptionHeight - 2 * Border.Height + 34), Place(BoardWindow).Size)
    End Sub

    <Fact()> _
    Public Sub Frame_ShowsTheEmulatorMirrored_ButForTheBottomStrip_AsItIsNow()
        Launch()
        ' The emulator writes its autoexec lines from the top left: mirrored, they stand right.
        Assert.True(Until(Function() Lit(Frame(), 0.5, 1, 0, 0.96)))
        ' Before anything is typed, the left half above the strip and the bottom strip itself must
        ' stay dark.
        Assert.False(Lit(Frame(), 0, 0.5, 0, 0.96))
        Assert.False(Lit(Frame(), 0, 1, 0.96, 1))
        ' Its input line, along the bottom edge, stays left to right.
        Run("xdotool", "type mirror")
        Assert.True(Until(Function() Lit(Frame(), 0, 0.5, 0.96, 1)))
        Assert.False(Lit(Frame(), 0.5, 1, 0.96, 1))
    End Sub

    <Fact()> _
    Public Sub Board_FollowsTheEmulatorIntoMinimizedAndBack()
        Launch()
        ' Unmapping is how the emulator's minimizing is simulated; Board must hide itself in turn.
        Run("xdotool", "windowunmap " & Emulator)
        Assert.True(Until(Function() Not Shown(BoardWindow)))
        Run("xdotool", "windowmap " & Emulator)
        Assert.True(Until(Function() Shown(BoardWindow)))
    End Sub

    <Fact()> _
    Public Sub MinimizeButton_MinimizesTheEmulator_AndBoardWithIt()
        Launch()
        ' 48 pixels from the right edge hits the minimize button; Click(17) hits close and
        ' Click(79) hits the info button.
        Click(48)
        Assert.True(Until(Function() Not Shown(Emulator) AndAlso Not Shown(BoardWindow)))
    End Sub

    <Fact()> _
    Public Sub CloseButton_EndsTheEmulatorAndTheProgram_AndDeletesTheWrittenFiles()
        Launch()
        Click(17)
        Assert.True(Program.WaitForExit(15000))
        Assert.True(Until(Function() Process.GetProcessesByName("DOSBox").Length = 0))
        Assert.Equal(New String() {"Prince.exe"}, Directory.GetFiles(Game).Select(AddressOf Path.GetFileName))
    End Sub

    <Fact()> _
    Public Sub EmulatorExiting_ClosesBoard()
        Launch()
        ' The emulator's prompt receives exit followed by Return, and Board must then end the
        ' program.
        Run("xdotool", "type exit")
        Run("xdotool", "key Return")
        Assert.True(Program.WaitForExit(15000))
    End Sub

    <Fact()> _
    Public Sub KeyOnBoard_HandsTheKeyboardToTheEmulator()
        Launch()
        ' The key goes to Board; it must pass focus to the emulator, after which typed text
        ' appears in the bottom strip's left half.
        Run("xdotool", "windowfocus --sync " & BoardWindow & " key k")
        Assert.True(Until(Function() Run("xdotool", "getwindowfocus") = Emulator))
        Run("xdotool", "type keys")
        Assert.True(Until(Function() Lit(Frame(), 0, 0.5, 0.96, 1)))
    End Sub

    <Fact()> _
    Public Sub DraggingTheCaption_MovesBoard_AndGivesTheKeyboardBackToTheEmulator()
        Launch()
        Run("xdotool", "windowfocus --sync " & BoardWindow)
        Dim Before As Rectangle = Place(BoardWindow)
        ' The press lands 16 pixels down the caption, and the two steps of 20 by 15 sum to the 40
        ' by 30 offset checked next; the pauses let each motion register.
        Run("xdotool", "mousemove " & Before.X + 200 & " " & Before.Y + 16 & " mousedown 1 sleep 0.3 mousemove_relative 20 15 sleep 0.3 mousemove_relative 20 15 sleep 0.3 mouseup 1")
        Assert.True(Until(Function() Place(BoardWindow).Location = Before.Location + New Size(40, 30)))
        Assert.True(Until(Function() Run("xdotool", "getwindowfocus") = Emulator))
    End Sub

    <Fact()> _
    Public Sub InfoButton_ShowsAbout()
        Launch()
        Click(79)
        Assert.True(Until(Function() Window("About") <> ""))
    End Sub

    ' Starts the program as the README does and gives its open dialog's window.
    Private Function OpenDialog() As String
        ' Program is the bash process running run.sh, so the tests wait on its exit as the
        ' program's.
        Program = Process.Start(New ProcessStartInfo("bash", Path.Combine(Root, "run.sh") & " start") With {.UseShellExecute = False})
        Assert.True(Until(Function() Window("Select executable Prince.exe to run the game") <> ""))
        Return Window("Select executable Prince.exe to run the game")
    End Function

    ' Chooses the game's Prince.exe and waits for Board and the emulator's window.
    Private Sub Launch()
        ' The full path is typed into the focused dialog, and Return then opens it.
        Run("xdotool", "windowfocus --sync " & OpenDialog() & " type " & Path.Combine(Game, "Prince.exe"))
        Run("xdotool", "key Return")
        Assert.True(Until(Function() Window("PoP Overall 1.0") <> ""))
        BoardWindow = Window("PoP Overall 1.0")
        ' Looked up only once Board's window shows, without a wait of its own.
        Emulator = Window("null")
    End Sub

    ' Clicks the caption button whose centre stands this far from Board's right edge.
    Private Sub Click(ByVal fromRight As Integer)
        Dim Board As Rectangle = Place(BoardWindow)
        ' 17 pixels below Board's top falls inside the 32-pixel band above Frame's picture.
        Run("xdotool", "mousemove " & Board.Right - fromRight & " " & Board.Y + 17 & " click 1")
    End Sub

    ' Whether the emulator's white shows in a part of Frame's picture, given in fractions of it.
    Private Function Lit(ByVal picture As Bitmap, ByVal left As Double, ByVal right As Double, ByVal top As Double, ByVal bottom As Double) As Boolean
        ' Fractions become pixel ranges whose end is excluded: on a 500-pixel-high picture, 0.96
        ' to 1 scans rows 480 to 499; a red value above 128 counts as lit.
        For Y As Integer = CInt(picture.Height * top) To CInt(picture.Height * bottom) - 1
            For X As Integer = CInt(picture.Width * left) To CInt(picture.Width * right) - 1
                If picture.GetPixel(X, Y).R > 128 Then Return True
            Next
        Next
        Return False
    End Function

    ' Frame's picture as the screen shows it: Board less its caption and 2-pixel margins.
    Private Function Frame() As Bitmap
        Dim Board As Rectangle = Place(BoardWindow)
        ' The 4 and 34 removed here match the margins and top band added in the launch test's size
        ' check.
        Dim Picture As New Bitmap(Board.Width - 4, Board.Height - 34)
        Using Capture As Graphics = Graphics.FromImage(Picture)
            Capture.CopyFromScreen(Board.X + 2, Board.Y + 32, 0, 0, Picture.Size)
        End Using
        Return Picture
    End Function

    Private Shared Function Place(ByVal window As String) As Rectangle
        ' With --shell, xdotool prints lines of the form WINDOW=, X=, Y=, WIDTH= and HEIGHT=, so
        ' entries 1 to 4 hold the position and size.
        Dim Values() As Integer = Run("xdotool", "getwindowgeometry --shell " & window).Split(ControlChars.Lf).Select(Function(Line) CInt(Line.Split("="c)(1))).ToArray()
        Return New Rectangle(Values(1), Values(2), Values(3), Values(4))
    End Function

    Private Shared Function Shown(ByVal window As String) As Boolean
        ' xwininfo reports IsViewable only while the window and all of its ancestors are mapped.
        Return Run("xwininfo", "-id " & window).Contains("IsViewable")
    End Function

    ' The first mapped top-level window of that name, or "".
    Private Shared Function Window(ByVal name As String) As String
        ' ^ and $ anchor the search pattern, so only whole-title matches count; with no match the
        ' output is empty and the first element is "".
        Return Run("xdotool", "search --onlyvisible --name ""^" & name & "$""").Split(ControlChars.Lf)(0)
    End Function

    Private Shared Function Until(ByVal condition As Func(Of Boolean)) As Boolean
        Dim Clock As Stopwatch = Stopwatch.StartNew()
        ' The condition is checked every 100 ms for about 15 seconds and is always tried at least
        ' once.
        Do
            If condition() Then Return True
            Threading.Thread.Sleep(100)
        Loop While Clock.Elapsed.TotalSeconds < 15
        Return False
    End Function

    Private Shared Function Run(ByVal tool As String, ByVal arguments As String) As String
        Using Started As Process = Process.Start(New ProcessStartInfo(tool, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' All output is read before waiting, so a full pipe cannot stall the tool; Trim drops
            ' the trailing newline so window ids compare equal.
            Dim Output As String = Started.StandardOutput.ReadToEnd()
            Started.WaitForExit()
            Return Output.Trim()
        End Using
    End Function

End Class
