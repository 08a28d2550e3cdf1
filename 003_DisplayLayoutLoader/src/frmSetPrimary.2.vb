' Gives the user a form for saving the connected displays as an XML settings file, opening display
' settings, starting a Launchpad executable, and exiting, shutting down or rebooting. The two
' properties hold the device name the form is on and the current primary display. Resize compares
' them to decide which of btnSetPrimary and btnRunLaunchpad is enabled, then recenters the
' controls. Many handlers first call frmHiddenStartup.ControlAutoClose(False), and the exit paths
' close and dispose frmHiddenStartup before End stops the process.
Option Strict On
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports Display_Settings
Public Class frmSetPrimary
    ''' <summary>
    ''' Both fields are kept trimmed by their properties, and while either is empty Resize changes
    ''' nothing.
    ''' </summary>
    Private _myDeviceName As String = ""
    Private _myCurrentPrimaryDisplay As String = ""


    ''' <summary>
    ''' The click of btnSetPrimary is wired here with AddHandler to SetPrimary rather than through a
    ''' Handles clause.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AddHandler btnSetPrimary.Click, AddressOf SetPrimary
    End Sub


    Private Sub btnShowDisplayProperties_Click(sender As Object, e As EventArgs) Handles btnShowDisplayProperties.Click
        frmHiddenStartup.ControlAutoClose(False)
        Process.Start("control.exe", "desk.cpl")
    End Sub

    ''' <summary>
    ''' modGetCurrentDisplays runs first because BuildLayout reads globConnectedDisplays and writes
    ''' whatever it holds at that moment.
    ''' </summary>
    Private Sub btnSaveMonitorInfo_Click(sender As Object, e As EventArgs) Handles btnSaveMonitorInfo.Click
        frmHiddenStartup.ControlAutoClose(False)
        modGetCurrentDisplays()
        BuildLayout()
    End Sub

    ''' <summary>
    ''' Clamps negative Y positions, serializes the display array to XML, replaces the file at
    ''' sSettingPath, creating its folder if needed, and confirms with a message box. A failure
    ''' shows its message and stops before any later step.
    ''' </summary>
    Private Sub BuildLayout()
        Dim bError_Occurred As Boolean
        Dim connectedDisplays As Display() = globConnectedDisplays
        'Check for negative monitor positions (-y values)
        For Each d As Display In connectedDisplays
            ' For example, a display at (1920, -300) is set to (1920, 0), and its X is left
            ' unchanged.
            If d.Location.Y < 0 Then
                d.Location = New Point(d.Location.X, 0)
            End If
        Next

        ' The serializer is built from the runtime type of the array, so the root element
        ' describes an array of Display.
        Dim XmlS As XmlSerializer = _
           New XmlSerializer(connectedDisplays.GetType())

        Dim XmlT As New StringWriter

        XmlS.Serialize(XmlT, connectedDisplays)

        Dim xml As String = XmlT.ToString
        '---------------------------------------------------------
        'end of serialize
        '---------------------------------------------------------
        bError_Occurred = False
        'see if the file exists
        If File.Exists(sSettingPath) Then
            Try
                File.Delete(sSettingPath)
            Catch ex As Exception
                If ex.Message IsNot Nothing Then
                    MsgBox(ex.Message)
                End If
                bError_Occurred = True
            End Try
        End If
        If bError_Occurred Then
            Exit Sub
        End If
        Dim fInfo As FileInfo = Nothing
        Try
            fInfo = New FileInfo(sSettingPath)
        Catch ex As Exception
            If ex.Message IsNot Nothing Then
                MsgBox(ex.Message)
                bError_Occurred = True
            End If
        End Try
        If bError_Occurred Then
            Exit Sub
        End If

        If fInfo IsNot Nothing Then
            If fInfo.Directory IsNot Nothing Then
                ' When the path yields an empty directory string, nothing is written and no
                ' message is shown.
                If fInfo.Directory.ToString <> "" Then
                    If Not Directory.Exists(fInfo.Directory.ToString) Then
                        Try
                            Directory.CreateDirectory(fInfo.Directory.ToString)
                        Catch ex As Exception
                            If ex.Message IsNot Nothing Then
                                MsgBox(ex.Message)
                                bError_Occurred = True
                            End If
                        End Try
                        If bError_Occurred Then
                            Exit Sub
                        End If
                    End If
                    Try
                        ' WriteAllText creates the file or overwrites it with the serialized XML.
                        File.WriteAllText(sSettingPath, xml)
                    Catch ex As Exception
                        If ex.Message IsNot Nothing Then
                            MsgBox(ex.Message)
                            bError_Occurred = True
                        End If
                    End Try
                    If Not bError_Occurred Then
                        MsgBox("Display Settings File has been created.", MsgBoxStyle.Information, "File Built")
                    End If
                End If
            End If
        End If



    End Sub

    ''' <summary>
    ''' Returns at once under a debugger. Otherwise it enables exactly one of the two buttons, then
    ''' centers the controls.
    ''' </summary>
    Private Sub frmSetPrimary_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If Debugger.IsAttached Then
            Exit Sub
        End If

        If _myDeviceName.Trim.ToUpper = "" Or _myCurrentPrimaryDisplay.Trim.ToUpper = "" Then
            Return
        End If
        ' The comparison ignores case and surrounding spaces, so "abc" and " ABC " count as the
        ' same display. That disables Set Primary and enables Run Launchpad.
        If _myDeviceName.Trim.ToUpper = _myCurrentPrimaryDisplay.Trim.ToUpper Then
            btnSetPrimary.Enabled = False
            btnRunLaunchpad.Enabled = True
        Else
            btnSetPrimary.Enabled = True
            btnRunLaunchpad.Enabled = False
        End If

        Dim iFMWidth As Integer
        Dim iFMHeight As Integer
        iFMWidth = Me.Width
        iFMHeight = Me.Height
        If iFMWidth > 0 And iFMHeight > 0 Then
            ' Example with a 1000x600 form and a 300x200 group box: the column is 500 - 150 = 350,
            ' and the row is CInt(600 * 0.33) - 100 = 198 - 100 = 98.
            Dim iColumnLoc As Integer = CInt(iFMWidth / 2)
            iColumnLoc = iColumnLoc - CInt(gbox_MonitorControls.Width / 2)
            Dim iRowLoc As Integer = 0
            Dim dModifier As Double = 0
            dModifier = 0.33
            iRowLoc = CInt(iFMHeight * dModifier) - CInt(gbox_MonitorControls.Height / 2)
            gbox_MonitorControls.Location = New System.Drawing.Point(iColumnLoc, iRowLoc)
            dModifier = 0.66
            iRowLoc = CInt(iFMHeight * dModifier) - CInt(btnRunLaunchpad.Height / 2)
            ' The button is centered on 66% of the form height and then moved 10 pixels lower. It
            ' reuses the group box column, so it lines up with the box's left edge.
            btnRunLaunchpad.Location = New System.Drawing.Point(iColumnLoc, iRowLoc + 10)

            iColumnLoc = CInt(iFMWidth / 2)
            iColumnLoc = iColumnLoc - CInt(lblAdvanced.Width / 2)
            ' Places the label 50 pixels above the bottom edge, measured from the full form
            ' height.
            lblAdvanced.Location = New System.Drawing.Point(iColumnLoc, Me.Height - lblAdvanced.Height - 50)

            lblShowDisplayName.Text = "LaunchPad Monitor Setup Utility" & vbNewLine & "NOTE: This program can be called at anytime by pressing CNTRL + ALT + M"

            lblShowDisplayName.Refresh()
            iColumnLoc = CInt(iFMWidth / 2)
            iColumnLoc = iColumnLoc - CInt(lblShowDisplayName.Width / 2)
            ' Centers the title label horizontally from its current width and keeps it 10 pixels
            ' from the top.
            lblShowDisplayName.Location = New System.Drawing.Point(iColumnLoc, 10)
        End If

    End Sub

    ''' <summary>
    ''' Checks the three folders in order. In the first one that exists and holds a match, it starts
    ''' the first Launchpad*.exe listed, then closes frmHiddenStartup and ends the process. If
    ''' nothing is found, only log entries are added.
    ''' </summary>
    Private Sub btnRunLaunchpad_Click(sender As Object, e As EventArgs) Handles btnRunLaunchpad.Click
        frmHiddenStartup.ControlAutoClose(False)
        Dim oFileList As New List(Of String)
        oFileList.Add("C:\Program Files\ObraVia\Launchpad2")
        oFileList.Add("C:\Program Files\ObraVia\Launchpad 2.5")
        oFileList.Add("C:\Program Files\ObraVia\Launchpad 3")
        Dim sptr As String = ""
        For Each s As String In oFileList
            sptr = s
            If Directory.Exists(sptr) Then
                frmHiddenStartup.Add2List("StartLP->Directory Found!")
                Dim fileList() As String = Directory.GetFiles(sptr, "Launchpad*.exe")
                If fileList IsNot Nothing Then
                    For Each StartLp As String In fileList
                        If StartLp IsNot Nothing Then
                            frmHiddenStartup.Add2List("StartLP->Start " & StartLp)

                            Dim pInfo As ProcessStartInfo = New ProcessStartInfo
                            Dim fInfo As FileInfo = New FileInfo(StartLp)
                            ' The working directory is the matched folder, and FileName is just
                            ' the file's name.
                            pInfo.WorkingDirectory = sptr
                            pInfo.FileName = fInfo.Name
                            Process.Start(pInfo)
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
        ' The menu opens at the label's location, given relative to this form.
        Me.cntxmnuAdvanced.Show(Me, Me.lblAdvanced.Location)
    End Sub


    Private Sub mnuExit_Click(sender As Object, e As EventArgs) Handles mnuExit.Click
        frmHiddenStartup.ControlAutoClose(False)
        frmHiddenStartup.Close()
        frmHiddenStartup.Dispose()
        End
    End Sub

    Private Sub mnuShutdown_Click(sender As Object, e As EventArgs) Handles mnuShutdown.Click
        Dim result As MsgBoxResult = MsgBox("Are you sure?", MsgBoxStyle.YesNo, "Shutdown?")
        If result = MsgBoxResult.Yes Then
            ' Windows shuts down after a 10-second delay. Whatever the answer, frmHiddenStartup is
            ' closed and the process ends.
            Process.Start("shutdown.exe", "-s -t 10")
        End If
        frmHiddenStartup.Close()
        frmHiddenStartup.Dispose()
        End
    End Sub

    Private Sub mnuReboot_Click(sender As Object, e As EventArgs) Handles mnuReboot.Click
        Dim result As MsgBoxResult = MsgBox("Are you sure?", MsgBoxStyle.YesNo, "Reboot?")
        If result = MsgBoxResult.Yes Then
            ' Restarts after a 10-second delay. As with shutdown, the process ends whether or not
            ' the user confirmed.
            Process.Start("shutdown.exe", "-r -t 10")
        End If
        frmHiddenStartup.Close()
        frmHiddenStartup.Dispose()
        End
    End Sub

    Private Sub mnuExitToWindows_Click(sender As Object, e As EventArgs) Handles mnuExitToWindows.Click
        frmHiddenStartup.ControlAutoClose(False)
        ' Starts Explorer before this program ends.
        Process.Start("Explorer.exe")
        frmHiddenStartup.Close()
        frmHiddenStartup.Dispose()
        End
    End Sub

    Private Sub mnuDisplayProperties_Click(sender As Object, e As EventArgs)
        Process.Start("control.exe")
    End Sub

    Private Sub mnuOpenCntrlPanel_Click(sender As Object, e As EventArgs) Handles mnuOpenCntrlPanel.Click
        Process.Start("control.exe", "desk.cpl")
    End Sub

    Private Sub frmSetPrimary_Load(sender As Object, e As EventArgs) Handles Me.Load
        lblShowDisplayName.Text = "LaunchPad Monitor Setup Utility" & vbNewLine & "NOTE: This program can be called at anytime by pressing CNTRL + ALT + M"
    End Sub


    ''' <summary>
    ''' Both the getter and the setter trim the value, and setting Nothing throws a
    ''' NullReferenceException on Trim.
    ''' </summary>
    Public Property CurrentDisplayFormIsOn() As String
        Get
            Return _myDeviceName.Trim
        End Get
        Set(value As String)
            _myDeviceName = value.Trim
        End Set
    End Property

    ''' <summary>
    ''' Resize compares this value with CurrentDisplayFormIsOn to pick which button to enable.
    ''' </summary>
    Public Property CurrentPrimaryDisplay() As String
        Get
            Return _myCurrentPrimaryDisplay.Trim
        End Get
        Set(value As String)
            _myCurrentPrimaryDisplay = value.Trim
        End Set
    End Property
End Class
