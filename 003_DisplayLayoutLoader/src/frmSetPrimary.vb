' Lets the user make the display this form sits on the primary one, save the current layout or
' start the launcher. Callers set CurrentDisplayFormIsOn and CurrentPrimaryDisplay, and the resize
' handler compares them to decide which of the set-primary and launch buttons is enabled and to
' center the controls. Setting primary rewrites the shared globConnectedDisplays array in place
' and passes it to globDisplayControl.UpdateSettings. Saving calls modMain first and then writes
' that same array as indented XML to sSettingPath. The launch and exit-type menu handlers start
' outside processes, close frmHiddenStartup and stop the whole application with End.
Imports System.IO

Public Class frmSetPrimary
    ''' <summary>
    ''' Device name of the display this form is on; it is compared, trimmed and case-insensitively,
    ''' with the names in globConnectedDisplays and with _myCurrentPrimaryDisplay.
    ''' </summary>
    Private _myDeviceName As String = ""
    Private _myCurrentPrimaryDisplay As String = ""
    ''' <summary>
    ''' Both accessors trim, so values are stored and returned without surrounding spaces; the
    ''' setter calls Trim on the value, so it must not be Nothing.
    ''' </summary>
    Public Property CurrentDisplayFormIsOn() As String
        Get
            Return Me._myDeviceName.Trim()
        End Get
        Set(ByVal value As String)
            Me._myDeviceName = value.Trim()
        End Set
    End Property

    Public Property CurrentPrimaryDisplay() As String
        Get
            Return Me._myCurrentPrimaryDisplay.Trim()
        End Get
        Set(ByVal value As String)
            Me._myCurrentPrimaryDisplay = value.Trim()
        End Set
    End Property

    ''' <summary>
    ''' Nothing happens unless both names are set. The matching display becomes primary at (0,0),
    ''' and every other entry is marked non-primary and placed on the same row.
    ''' </summary>
    Private Sub SetPrimary(sender As Object, e As EventArgs) Handles btnSetPrimary.Click
        frmHiddenStartup.ControlAutoClose(False)
        If Not Me._myDeviceName.Trim() = "" And Not Me._myCurrentPrimaryDisplay.Trim() = "" Then
            gbox_MonitorControls.Enabled = False
            lblAdvanced.Enabled = False
            btnRunLaunchpad.Enabled = False

            ' The other attached displays follow the new primary in a row, from this form's width on.
            Dim iNextX As Integer = Me.Width
            ' Worked example: form width 1920, then entry A (this form's display), B attached and
            ' 1280 wide, and C detached. B goes to (1920,0) and C to (3200,0). A detached entry
            ' still gets a position but does not push the next one along.
            For i As Integer = 0 To globConnectedDisplays.Length - 1
                If globConnectedDisplays(i).DeviceName.Trim().ToUpper() = Me._myDeviceName.Trim().ToUpper() Then
                    'Set the screen accordingly...
                    frmHiddenStartup.Add2List("Set display, " + Me._myDeviceName + " to loc(0,0)")
                    globConnectedDisplays(i).m_Location = New Point(0, 0)
                    frmHiddenStartup.Add2List("Set display, " + Me._myDeviceName + " to Primary TRUE")
                    globConnectedDisplays(i).m_Primary = True
                Else
                    ' For the other displays the log uses the array index rather than the device
                    ' name.
                    frmHiddenStartup.Add2List("Set display, " + i.ToString() + " to loc(" + iNextX.ToString() + ",0)")
                    globConnectedDisplays(i).m_Location = New Point(iNextX, 0)
                    If globConnectedDisplays(i).Attached Then iNextX += globConnectedDisplays(i).Size.Width
                    frmHiddenStartup.Add2List("Set display, " + i.ToString() + " to Primary FALSE")
                    globConnectedDisplays(i).m_Primary = False
                End If
            Next
            frmHiddenStartup.Add2List("Update Settings(2)")
            ' The whole array, changed in place, is sent in one call; the controls stay disabled
            ' until it returns, so no second change can start meanwhile.
            globDisplayControl.UpdateSettings(globConnectedDisplays)
            gbox_MonitorControls.Enabled = True
            lblAdvanced.Enabled = True
            btnRunLaunchpad.Enabled = True
        End If
    End Sub

    Private Sub btnShowDisplayProperties_Click(sender As Object, e As EventArgs) Handles btnShowDisplayProperties.Click
        frmHiddenStartup.ControlAutoClose(False)
        Process.Start("control.exe", "desk.cpl")
    End Sub

    Private Sub btnSaveMonitorInfo_Click(sender As Object, e As EventArgs) Handles btnSaveMonitorInfo.Click
        frmHiddenStartup.ControlAutoClose(False)
        ' modGetCurrentDisplays runs first, so BuildLayout reads globConnectedDisplays only after
        ' that call.
        modMain.modGetCurrentDisplays()
        BuildLayout()
    End Sub

    Private Sub BuildLayout()
        ' This name refers to the same array as globConnectedDisplays, so the Y clamp below and
        ' the data written to the file are those of the shared array.
        Dim myDisplayArray() As Display_Settings.Display = globConnectedDisplays
        For Each DispObj As Display_Settings.Display In myDisplayArray
            ' Negative Y values are raised to 0 and X is kept; for example, (-1280,-200) is saved
            ' as (-1280,0).
            If DispObj.Location.Y < 0 Then
                DispObj.Location = New Drawing.Point(DispObj.Location.X, 0)
            End If
        Next

        'Catch Errors...
        Dim isError As Boolean = False
        Dim mySerializer As Xml.Serialization.XmlSerializer = Nothing
        Try
            ' If no serializer can be built for the array type, the method quietly skips writing
            ' the file.
            mySerializer = New Xml.Serialization.XmlSerializer(myDisplayArray.GetType())
        Catch ex As Exception
            isError = True
        End Try

        If Not isError Then
            'Save the XML File, creating its folder first...
            Directory.CreateDirectory(Path.GetDirectoryName(sSettingPath))
            ' FileMode.Create replaces any earlier file at sSettingPath.
            Dim myFileStream As FileStream = New FileStream(sSettingPath, FileMode.Create)
            If Not mySerializer Is Nothing And Not myFileStream Is Nothing Then
                ' The writer is disposed at End Using, and the file holds the whole array as
                ' indented UTF-8 XML.
                Using myTextWriter As Xml.XmlTextWriter = New Xml.XmlTextWriter(myFileStream, System.Text.Encoding.UTF8)
                    myTextWriter.Formatting = Xml.Formatting.Indented
                    mySerializer.Serialize(myTextWriter, myDisplayArray)
                    myTextWriter.Flush()
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Button state and layout are recomputed only when no debugger is attached and both names are
    ''' set.
    ''' </summary>
    Private Sub frmSetPrimary_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If Debugger.IsAttached Then Exit Sub
        If Not (Me._myDeviceName.Trim().ToUpper() = "" Or Me._myCurrentPrimaryDisplay.Trim().ToUpper() = "") Then
            ' On the primary display only launching is offered; on any other display only making
            ' it primary is.
            If Me._myDeviceName.Trim().ToUpper() = Me._myCurrentPrimaryDisplay.Trim().ToUpper() Then
                btnSetPrimary.Enabled = False
                btnRunLaunchpad.Enabled = True
            Else
                btnSetPrimary.Enabled = True
                btnRunLaunchpad.Enabled = False
            End If

            Dim myWidth As Integer = Me.Width
            Dim myHeight As Integer = Me.Height
            If myWidth > 0 And myHeight > 0 Then 'do not reset if form is minimized, or something...
                ' Worked example: on a 1000x600 form, a 300x120 group box goes to x = 500 - 150 =
                ' 350 and y = CInt(198) - 60 = 138. The launch button shares that x and sits 0.66
                ' of the height down, plus 10 pixels.
                Dim myLoc As Integer = CInt(myWidth / 2)
                myLoc = myLoc - CInt(gbox_MonitorControls.Width / 2)
                Dim y As Integer = 0
                Dim myHeightFraction As Double = 0.33
                y = CInt(myHeight * myHeightFraction) - CInt(gbox_MonitorControls.Height / 2)
                gbox_MonitorControls.Location = New Point(myLoc, y)

                myHeightFraction = 0.66
                y = CInt(myHeight * myHeightFraction) - CInt(btnRunLaunchpad.Height / 2)
                btnRunLaunchpad.Location = New Point(myLoc, y + 10)

                ' The advanced label is centered horizontally, with its bottom edge 50 pixels
                ' above the form's bottom edge.
                myLoc = CInt(myWidth / 2)
                myLoc = myLoc - CInt(lblAdvanced.Width / 2)
                lblAdvanced.Location = New Point(myLoc, Me.Height - lblAdvanced.Height - 50)

                ' The text is assigned and the label refreshed before its width is read, so the
                ' centering below uses the label's current size.
                lblShowDisplayName.Text = "LaunchPad Monitor Setup Utility" + vbNewLine + "NOTE: This program can be called at anytime by pressing CNTRL + ALT + M"
                lblShowDisplayName.Refresh()
                myLoc = CInt(myWidth / 2)
                myLoc = myLoc - CInt(lblShowDisplayName.Width / 2)
                lblShowDisplayName.Location = New Point(myLoc, 10)
            End If
        End If
    End Sub

    Private Sub btnRunLaunchpad_Click(sender As Object, e As EventArgs) Handles btnRunLaunchpad.Click
        frmHiddenStartup.ControlAutoClose(False)
        ' The folders are tried in this order. The first existing folder that holds any
        ' Launchpad*.exe decides, and only its first matching file is started.
        Dim LaunchpadPaths As New List(Of String)
        LaunchpadPaths.Add("C:\Program Files\ObraVia\Launchpad2")
        LaunchpadPaths.Add("C:\Program Files\ObraVia\Launchpad 2.5")
        LaunchpadPaths.Add("C:\Program Files\ObraVia\Launchpad 3")

        Dim myDir As String = ""
        For Each myDir In LaunchpadPaths
            If Directory.Exists(myDir) Then
                frmHiddenStartup.Add2List("StartLP->Directory Found!")
                Dim MyFiles() As String = Directory.GetFiles(myDir, "Launchpad*.exe")
                If Not MyFiles Is Nothing Then
                    For Each myExe As String In MyFiles
                        If Not myExe Is Nothing Then
                            frmHiddenStartup.Add2List("StartLP->Start " + myExe)
                            Dim myStartinfo As New ProcessStartInfo
                            Dim info As New FileInfo(myExe)
                            ' The program is started by its bare file name, with its folder as the
                            ' working directory.
                            myStartinfo.WorkingDirectory = myDir
                            myStartinfo.FileName = info.Name
                            Process.Start(myStartinfo)
                            ' After the start, the hidden startup form is closed and disposed and
                            ' End stops the application at once. If no folder or file matches,
                            ' only log lines are written and this form stays open.
                            frmHiddenStartup.Close()
                            frmHiddenStartup.Dispose()
                            End
                        End If
                    Next
                Else
                    frmHiddenStartup.Add2List("StartLP->FileList returned NOTHING")
                End If
            End If
        Next
    End Sub

    Private Sub lblAdvanced_MouseUp(sender As Object, e As MouseEventArgs) Handles lblAdvanced.MouseUp
        ' Any mouse button release opens the menu, not only a right-click, at the label's place.
        cntxmnuAdvanced.Show(Me, lblAdvanced.Location)
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As EventArgs) Handles mnuExit.Click
        frmHiddenStartup.ControlAutoClose(False)
        frmHiddenStartup.Close()
        frmHiddenStartup.Dispose()
        End
    End Sub

    Private Sub mnuShutdown_Click(sender As Object, e As EventArgs) Handles mnuShutdown.Click
        ' The application closes whatever the answer; a Yes also has shutdown.exe power off the
        ' machine after 10 seconds.
        If MsgBox("Are you sure?", MsgBoxStyle.YesNo, "Shutdown?") = MsgBoxResult.Yes Then
            Process.Start("shutdown.exe", "-s -t 10")
        End If
        frmHiddenStartup.Close()
        frmHiddenStartup.Dispose()
        End
    End Sub

    Private Sub mnuReboot_Click(sender As Object, e As EventArgs) Handles mnuReboot.Click
        ' The application closes whatever the answer; a Yes also has shutdown.exe restart the
        ' machine after 10 seconds.
        If MsgBox("Are you sure?", MsgBoxStyle.YesNo, "Reboot?") = MsgBoxResult.Yes Then
            Process.Start("shutdown.exe", "-r -t 10")
        End If
        frmHiddenStartup.Close()
        frmHiddenStartup.Dispose()
        End
    End Sub

    Private Sub mnuExitToWindows_Click(sender As Object, e As EventArgs) Handles mnuExitToWindows.Click
        frmHiddenStartup.ControlAutoClose(False)
        ' Explorer is started first, and then this application closes the startup form and ends.
        Process.Start("Explorer.exe")
        frmHiddenStartup.Close()
        frmHiddenStartup.Dispose()
        End
    End Sub

    Private Sub mnuDisplayProperties_Click(sender As Object, e As EventArgs)
        Process.Start("control.exe")
    End Sub


    ''' <summary>
    ''' Opens the same display settings applet as btnShowDisplayProperties, but without the
    ''' ControlAutoClose call.
    ''' </summary>
    Private Sub mnuOpenCntrlPanel_Click(sender As Object, e As EventArgs) Handles mnuOpenCntrlPanel.Click
        Process.Start("control.exe", "desk.cpl")
    End Sub

    Private Sub frmSetPrimary_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The resize handler sets this same heading again before measuring it.
        lblShowDisplayName.Text = "LaunchPad Monitor Setup Utility" + vbNewLine + "NOTE: This program can be called at anytime by pressing CNTRL + ALT + M"
    End Sub

End Class
