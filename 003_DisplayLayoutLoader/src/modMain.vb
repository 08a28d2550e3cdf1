' Keeps the program's shared display state in one module: a display-control object whose events
' are all routed into the startup form's list, the last-read array of connected displays, and the
' settings path. Callers refresh the array through modGetCurrentDisplays, which must run before
' globConnectedDisplays is read, because the array stays Nothing until the first successful call.
Imports Display_Settings

Module modMain
    ''' <summary>
    ''' Filled only by modGetCurrentDisplays; after a failed refresh it keeps whatever the previous
    ''' successful call stored.
    ''' </summary>
    Public globConnectedDisplays() As Display
    ''' <summary>
    ''' WithEvents is what lets the Handles clauses below bind to this instance.
    ''' </summary>
    Public WithEvents globDisplayControl As New Display_Settings.Display_Settings
    ''' <summary>
    ''' Only the path is built here; frmSetPrimary's BuildLayout creates the folder when it saves, and
    ''' the readers check that the file exists.
    ''' </summary>
    Public sSettingPath As String = (Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ObraVia\MonitorLayout.xml")

    ''' <summary>
    ''' Returns True only when both InitializeDisplays and the Displays read succeed; any exception
    ''' is swallowed and reported only as False, so callers must check the result.
    ''' </summary>
    Public Function modGetCurrentDisplays() As Boolean
        Try
            globDisplayControl.InitializeDisplays()
            ' Assigned after initialization, so an exception inside InitializeDisplays leaves the
            ' earlier array untouched.
            globConnectedDisplays = globDisplayControl.Displays
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Debug text gets a DC: prefix and is dropped whenever the startup form reference is Nothing,
    ''' so messages raised before that form exists are lost.
    ''' </summary>
    Private Sub globDisplayControl_DebugMSG(ByVal Message As String) Handles globDisplayControl.DebugMSG
        If frmHiddenStartup IsNot Nothing Then frmHiddenStartup.Add2List("DC:" & Message)
    End Sub


#Region "Events DisplayControl"
    ''' <summary>
    ''' Every handler in this region only logs a fixed label; none reads sender or e or updates the
    ''' stored displays, so globConnectedDisplays can go stale until modGetCurrentDisplays runs
    ''' again.
    ''' </summary>
    Private Sub globDisplayControl_Display_AttachedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles globDisplayControl.Display_AttachedChanged
        If frmHiddenStartup IsNot Nothing Then frmHiddenStartup.Add2List("DC: Attached Changed")
    End Sub

    Private Sub globDisplayControl_Display_BitPerPixelChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles globDisplayControl.Display_BitPerPixelChanged
        If frmHiddenStartup IsNot Nothing Then frmHiddenStartup.Add2List("DC: BitPerPX Changed")
    End Sub

    Private Sub globDisplayControl_Display_FrequencyChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles globDisplayControl.Display_FrequencyChanged
        If frmHiddenStartup IsNot Nothing Then frmHiddenStartup.Add2List("DC: Freq Changed")
    End Sub

    Private Sub globDisplayControl_Display_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles globDisplayControl.Display_LocationChanged
        If frmHiddenStartup IsNot Nothing Then frmHiddenStartup.Add2List("DC: Loc Changed")
    End Sub

    Private Sub globDisplayControl_Display_PrimaryChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles globDisplayControl.Display_PrimaryChanged
        If frmHiddenStartup IsNot Nothing Then frmHiddenStartup.Add2List("DC: Primary Changed")
    End Sub

    Private Sub globDisplayControl_Display_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles globDisplayControl.Display_SizeChanged
        If frmHiddenStartup IsNot Nothing Then frmHiddenStartup.Add2List("DC: Size Changed")
    End Sub

    Private Sub globDisplayControl_Display_StateFlagsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles globDisplayControl.Display_StateFlagsChanged
        If frmHiddenStartup IsNot Nothing Then frmHiddenStartup.Add2List("DC: State Changed")
    End Sub

    Private Sub globDisplayControl_DisplayCapacitiesChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles globDisplayControl.DisplayCapacitiesChanged
        If frmHiddenStartup IsNot Nothing Then frmHiddenStartup.Add2List("DC: Capacities Changed")
    End Sub

    Private Sub globDisplayControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles globDisplayControl.Disposed
        If frmHiddenStartup IsNot Nothing Then frmHiddenStartup.Add2List("DC: Disposed")
    End Sub

    Private Sub globDisplayControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles globDisplayControl.SelectedIndexChanged
        If frmHiddenStartup IsNot Nothing Then frmHiddenStartup.Add2List("DC: Selected INdex changed")
    End Sub

#End Region

End Module
