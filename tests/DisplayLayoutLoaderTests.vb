''' <summary>
''' Tests the DisplayLayoutLoader program against a sample displays file from
''' Helpers.UseSampleDisplays, one display per line as name|adapter|monitor|flags|x|y|. In that
''' file, flag 1 means attached and 5 means attached and primary; the tests rewrite lines to change
''' the layout. Scenarios that can end the process run in a child through ChildProcess.RunChild, and
''' the tests assert on its printed output. XDG_DATA_HOME puts the program's layout file at
''' ObraVia/MonitorLayout.xml inside a temporary folder. Private handlers, fields and the My.Forms
''' default instances are reached by reflection with Flags.
''' </summary>
Public Class DisplayLayoutLoaderTests
    ''' <summary>
    ''' Static is included because DefaultForm reads the shared Forms property.
    ''' </summary>
    Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public
    Private Shared ReadOnly Program As Assembly = GetType(DisplayLayoutLoader.frmSetPrimary).Assembly

#Region "Scenarios run in a child process"
    ''' <summary>The program's default instance of a form (My.Forms), which its own code refers to.</summary>
    Private Shared Function DefaultForm(ByVal name As String) As Form
        ' My.MyProject.Forms is a shared, non-public property, so it is read with
        ' GetValue(Nothing).
        Dim forms = Program.GetType("DisplayLayoutLoader.My.MyProject").GetProperty("Forms", Flags).GetValue(Nothing)
        ' Reading a form property of My.Forms creates that form's default instance on first use.
        ' The handlers' own references to the form then reach this same instance.
        Return DirectCast(forms.GetType().GetProperty(name, Flags).GetValue(forms), Form)
    End Function

    Private Shared Function Member(ByVal target As Object, ByVal name As String) As Object
        Dim prop = target.GetType().GetProperty(name, Flags)
        ' A property is tried first, then a field. A name that is neither fails with a
        ' NullReferenceException.
        Return If(prop IsNot Nothing, prop.GetValue(target), target.GetType().GetField(name, Flags).GetValue(target))
    End Function

    Private Shared Sub Handle(ByVal target As Object, ByVal handler As String)
        ' The target is passed as sender along with EventArgs.Empty, which suits handlers taking
        ' (Object, EventArgs).
        target.GetType().GetMethod(handler, Flags).Invoke(target, {target, EventArgs.Empty})
    End Sub

    ''' <summary>What the program does when its startup form is shown; prints the screens it opened and its log.</summary>
    Public Shared Sub Start()
        Dim startup = DefaultForm("frmHiddenStartup")
        ' The Shown handler is called directly, without showing the form or running a message
        ' loop.
        Handle(startup, "frmHiddenStartup_Shown")
        ' Only forms currently open are listed, so a display whose screen was never shown prints
        ' no line.
        For Each form In Application.OpenForms.OfType(Of DisplayLayoutLoader.frmSetPrimary)()
            Console.WriteLine("screen {0} {1} {2}", form.CurrentDisplayFormIsOn, form.Location, form.Size)
        Next
        For Each line In DirectCast(Member(startup, "lstMsg"), ListBox).Items
            Console.WriteLine(line)
        Next
    End Sub

    ''' <summary>Clicks a control of the setup screen on display n while the countdown runs, answering Yes to any question.</summary>
    Public Shared Sub Click(ByVal handler As String, ByVal n As String)
        ' modGetCurrentDisplays fills the shared globConnectedDisplays field, which is read on the
        ' next line.
        Program.GetType("DisplayLayoutLoader.modMain").GetMethod("modGetCurrentDisplays").Invoke(Nothing, Nothing)
        Dim displays = DirectCast(Program.GetType("DisplayLayoutLoader.modMain").GetField("globConnectedDisplays").GetValue(Nothing), Display_Settings.Display())
        Dim startup = DefaultForm("frmHiddenStartup")
        ' This is called before the handler runs. The last line then reports whether the handler
        ' left tmrAutoHide enabled.
        DirectCast(startup, DisplayLayoutLoader.frmHiddenStartup).ControlAutoClose(True)
        ' The form is built but not shown. n arrives as text from the command line and is the
        ' index of the display this screen stands on.
        Dim form As New DisplayLayoutLoader.frmSetPrimary With {
            .CurrentPrimaryDisplay = displays.First(Function(d) d.Primary).DeviceName,
            .CurrentDisplayFormIsOn = displays(CInt(n)).DeviceName,
            .Size = displays(CInt(n)).Size}
        ' A Timer ticks only inside a message loop, such as the one a modal question runs while
        ' the handler waits. On each tick it clicks the first open button whose text, without its
        ' ampersand, is Yes.
        Dim answer As New Timer With {.Interval = 200, .Enabled = True}
        AddHandler answer.Tick, Sub() Application.OpenForms.Cast(Of Form).SelectMany(Function(f) f.Controls.OfType(Of Button)).
            FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Yes")?.PerformClick()
        Handle(form, handler)
        ' Handlers that end the process never reach this line, which the theory checks as an
        ' absent countdown.
        Console.WriteLine("countdown " & DirectCast(Member(startup, "tmrAutoHide"), Timer).Enabled)
    End Sub
#End Region

    Private Shared Function Serialize(ByVal displays As Display_Settings.Display(), ByVal file As String) As String
        ' Missing folders such as ObraVia are created first.
        IO.Directory.CreateDirectory(Path.GetDirectoryName(file))
        Using writer As New StreamWriter(file)
            ' Call is needed because a Visual Basic statement cannot begin with New.
            Call New Xml.Serialization.XmlSerializer(GetType(Display_Settings.Display())).Serialize(writer, displays)
        End Using
        Return file
    End Function

    Private Shared Function Deserialize(ByVal file As String) As Display_Settings.Display()
        Using reader As New StreamReader(file)
            Return DirectCast(New Xml.Serialization.XmlSerializer(GetType(Display_Settings.Display())).Deserialize(reader), Display_Settings.Display())
        End Using
    End Function

    <Fact>
    Public Sub Start_AppliesTheSavedLayout_ThenOpensAScreenOnEachAttachedDisplay()
        Dim displaysFile = Helpers.UseSampleDisplays()
        Dim data = Helpers.NewFolder()
        ' The layout is built from the current sample displays and then swapped. DISPLAY1 goes to
        ' x 1280 as non-primary, and DISPLAY2 goes to the origin as primary. After applying it,
        ' the file should show DISPLAY1 with flags 1 at 1280,0 and DISPLAY2 with flags 5 at 0,0.
        Dim saved = New Display_Settings.Display_Settings().Displays
        saved(0).m_Location = New Point(1280, 0)
        saved(0).m_Primary = False
        saved(1).m_Location = New Point(0, 0)
        saved(1).m_Primary = True
        Serialize(saved, Path.Combine(data, "ObraVia", "MonitorLayout.xml"))

        ' On Mono, the local application data folder follows XDG_DATA_HOME, so the child reads the
        ' layout written above.
        Dim output = ChildProcess.RunChild("DisplayLayoutLoaderTests.Start", data, New Dictionary(Of String, String) From {{"XDG_DATA_HOME", data}})

        Assert.Contains("Load Layout returned True", output)
        Assert.Contains("\\.\DISPLAY1|Stand-in Graphics Adapter|Stand-in Monitor A|1|1280|0|", IO.File.ReadAllText(displaysFile))
        Assert.Contains("\\.\DISPLAY2|Stand-in Graphics Adapter|Stand-in Monitor B|5|0|0|", IO.File.ReadAllText(displaysFile))
        ' The screen lines are sorted because the order in which forms open is not fixed.
        Dim screens = output.Split({vbLf}, StringSplitOptions.None).Where(Function(line) line.StartsWith("screen ")).OrderBy(Function(line) line)
        Assert.Equal({"screen \\.\DISPLAY1 {X=1280,Y=0} {Width=1280, Height=1024}", "screen \\.\DISPLAY2 {X=0,Y=0} {Width=1280, Height=1024}"}, screens)
        ' The third display is not attached, so it gets a log line and no screen.
        Assert.Contains("childforms(2) NOT ATTACHED.", output)
    End Sub

    <Fact>
    Public Sub Start_RefusesAnEmptyLayoutFile()
        Dim displaysFile = Helpers.UseSampleDisplays()
        Dim before = IO.File.ReadAllText(displaysFile)
        Dim data = Helpers.NewFolder()
        IO.Directory.CreateDirectory(Path.Combine(data, "ObraVia"))
        ' An empty file cannot be read as a layout. The test expects the load to fail, the
        ' displays file to stay unchanged and the screen for index 1 to still be shown.
        IO.File.WriteAllText(Path.Combine(data, "ObraVia", "MonitorLayout.xml"), "")

        Dim output = ChildProcess.RunChild("DisplayLayoutLoaderTests.Start", data, New Dictionary(Of String, String) From {{"XDG_DATA_HOME", data}})

        Assert.Contains("Load Layout returned False", output)
        Assert.Contains("childforms(1) Attached. Show()", output)
        Assert.Equal(before, IO.File.ReadAllText(displaysFile))
    End Sub

    <Fact>
    Public Sub SetPrimary_MovesThisScreensDisplayToTheOriginAsPrimary_AndTheOthersIntoARow()
        Dim displaysFile = Helpers.UseSampleDisplays()
        ' Changing the third display's flags from 0 to 1 attaches it at x 2560. After SetPrimary
        ' on display 1, the test expects display 1 at 0,0 as primary, display 0 at 1280 and
        ' display 2 at 2560.
        IO.File.WriteAllText(displaysFile, IO.File.ReadAllText(displaysFile).Replace("|0|2560|0|", "|1|2560|0|"))

        Dim output = ChildProcess.RunChild("DisplayLayoutLoaderTests.Click SetPrimary 1", Helpers.NewFolder())

        Assert.Contains("countdown False", output)
        ' A new Display_Settings reads the displays file as the child left it.
        Dim displays = New Display_Settings.Display_Settings().Displays
        Assert.True(displays(1).Primary)
        Assert.Equal(New Point(0, 0), displays(1).Location)
        Assert.Equal(New Point(1280, 0), displays(0).Location)
        Assert.Equal(New Point(2560, 0), displays(2).Location)
    End Sub

    <Fact>
    Public Sub MoreOptions_OpensTheMenuAtTheLabel_OnTheScreensOwnDisplay()
        ' This test runs in-process because opening the menu does not end the process. The form
        ' sits where the second display would be.
        Using form As New DisplayLayoutLoader.frmSetPrimary With {.StartPosition = FormStartPosition.Manual, .Location = New Point(1280, 0), .Size = New Size(1280, 1024)}
            form.Show()
            Dim label = DirectCast(Member(form, "lblAdvanced"), Label)
            form.GetType().GetMethod("lblAdvanced_MouseUp", Flags).Invoke(form, {label, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})

            Dim menu = DirectCast(Member(form, "cntxmnuAdvanced"), ContextMenuStrip)
            ' The menu is expected to open at the label's top-left corner in screen coordinates,
            ' not at the mouse position.
            Assert.Equal(form.PointToScreen(label.Location), menu.Bounds.Location)
            ' The menu is closed so it does not stay open after the form is disposed.
            menu.Close()
        End Using
    End Sub

    <Fact>
    Public Sub SaveMonitorInfo_WritesTheLayoutIntoANewFolder_WithNoDisplayAboveTheTop()
        Dim displaysFile = Helpers.UseSampleDisplays()
        ' DISPLAY2 is moved up to y = -200. The assertion below expects it saved at (1280, 0).
        IO.File.WriteAllText(displaysFile, IO.File.ReadAllText(displaysFile).Replace("|1|1280|0|", "|1|1280|-200|"))
        ' The folder "new" does not exist yet, so saving must create it.
        Dim data = Path.Combine(Helpers.NewFolder(), "new")

        ChildProcess.RunChild("DisplayLayoutLoaderTests.Click btnSaveMonitorInfo_Click 0", Helpers.NewFolder(), New Dictionary(Of String, String) From {{"XDG_DATA_HOME", data}})

        Dim saved = Deserialize(Path.Combine(data, "ObraVia", "MonitorLayout.xml"))
        Assert.Equal({"\\.\DISPLAY1", "\\.\DISPLAY2", "\\.\DISPLAY3"}, saved.Select(Function(d) d.DeviceName))
        Assert.True(saved(0).m_Primary)
        Assert.Equal(New Point(1280, 0), saved(1).m_Location)
    End Sub

    <Theory>
    <InlineData("btnShowDisplayProperties_Click", "control.exe desk.cpl", "countdown False")>
    <InlineData("mnuOpenCntrlPanel_Click", "control.exe desk.cpl", "countdown True")>
    <InlineData("btnRunLaunchpad_Click", "Launchpad.exe", "")>
    <InlineData("mnuShutdown_Click", "shutdown.exe -s -t 10", "")>
    <InlineData("mnuReboot_Click", "shutdown.exe -r -t 10", "")>
    <InlineData("mnuExitToWindows_Click", "Explorer.exe", "")>
    <InlineData("mnuExit_Click", "", "")>
    Public Sub Buttons_AndMenu_StartTheirHostProgram_AndEndWhereTheyShould(handler As String, started As String, countdown As String)
        Helpers.UseSampleDisplays()
        Dim dir = Helpers.NewFolder()
        ' Mono finds the folder by its literal name, and MONO_IOMAP turns the name into a path to start in.
        Helpers.Run("mkdir", "-p ""C:\Program Files\ObraVia\Launchpad 3"" ""C:/Program Files/ObraVia/Launchpad 3""", dir)
        Helpers.Run("cp", """" & Helpers.Root & "/stubs/bin/host-program"" ""C:\Program Files\ObraVia\Launchpad 3/Launchpad.exe""", dir)
        Dim log = Path.Combine(dir, "host-programs.log")

        ' stubs/bin comes first on PATH, so control.exe, shutdown.exe and Explorer.exe resolve to
        ' programs there.
        Dim output = ChildProcess.RunChild("DisplayLayoutLoaderTests.Click " & handler & " 0", dir, New Dictionary(Of String, String) From {
            {"PATH", Path.Combine(Helpers.Root, "stubs/bin") & ":" & Environment.GetEnvironmentVariable("PATH")},
            {"HOST_PROGRAMS_LOG", log}})

        ' A started program may write its log late. The test waits up to 20 × 250 ms = 5 s and
        ' skips the wait when nothing should start.
        For i = 1 To 20
            If started = "" OrElse IO.File.Exists(log) Then Exit For
            Threading.Thread.Sleep(250)
        Next
        ' Each started program is expected to append its command line and a line feed.
        ' mnuExit_Click expects no log at all.
        Assert.Equal(If(started = "", "", started & vbLf), If(IO.File.Exists(log), IO.File.ReadAllText(log), ""))
        If countdown = "" Then Assert.DoesNotContain("countdown", output) Else Assert.Contains(countdown, output)
    End Sub

    <Fact>
    Public Sub FrmMain_BuildsALayout_AndReloadsOnlyWhenAnotherDisplayIsPrimary()
        Dim displaysFile = Helpers.UseSampleDisplays()
        Using form As New DisplayLayoutLoader.frmMain
            Dim layout = Path.Combine(Helpers.NewFolder(), "MonitorLayout.xml")
            ' _SPath is pointed at a temporary file so the build writes there instead of the
            ' program's own path.
            form.GetType().GetField("_SPath", Flags).SetValue(form, layout)
            Handle(form, "btnBuildLayout_Click")
            Assert.Equal(3, Deserialize(layout).Length)

            Dim verify = form.GetType().GetMethod("VerifyLayout", Flags)
            ' VerifyLayout's second parameter is ByRef. Invoke copies its result back into
            ' args(1), so the array is rebuilt before the second call.
            Dim args As Object() = {layout, False}
            Assert.True(CBool(verify.Invoke(form, args)))
            Assert.False(CBool(args(1)))

            ' The flags are swapped so DISPLAY2 becomes primary and DISPLAY1 stays attached. The
            ' layout still verifies, but the ByRef result now reports that another display is
            ' primary.
            IO.File.WriteAllText(displaysFile, IO.File.ReadAllText(displaysFile).Replace("|5|0|0|", "|1|0|0|").Replace("|1|1280|0|", "|5|1280|0|"))
            args = {layout, False}
            Assert.True(CBool(verify.Invoke(form, args)))
            Assert.True(CBool(args(1)))
        End Using
    End Sub
End Class
