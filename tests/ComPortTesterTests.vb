''' <summary>
''' Checks that the ComPortTester form's XmitTest marks a looped-back port as passed and an unlooped
''' one as failed. The test starts loopback.sh for COM1 in a fresh folder and works in that folder.
''' It then calls the private XmitTest by reflection for ports 0 and 1 while a background thread
''' delivers DataReceived, and reads the outcome from lblResults. The working directory is restored
''' afterwards, and the processes named by the script's output are killed.
''' </summary>
Public Class ComPortTesterTests
    Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    <Fact>
    Public Sub XmitTest_ListsTheLoopedPortAsPassed()
        Dim dir = Helpers.NewFolder()
        Dim loopback = Helpers.Run(Helpers.Root & "/stubs/serial/loopback.sh", "COM1", dir)
        Dim saved = Environment.CurrentDirectory
        ' The form runs with this folder as its working directory. The Finally block restores the
        ' old directory so later tests are unaffected.
        Environment.CurrentDirectory = dir
        Try
            Dim form As New ComPortTester.frmMain
            Dim port = DirectCast(form.GetType().GetProperty("SerialPort1", Flags).GetValue(form), SerialPort)
            ' Mono never raises DataReceived; raise it as Windows does while bytes are waiting.
            Dim watching = True
            Dim watcher As New Threading.Thread(
                Sub()
                    While watching
                        Try
                            If port.IsOpen AndAlso port.BytesToRead > 0 Then
                                ' SerialDataReceivedEventArgs has no public constructor, and
                                ' OnDataReceived is not public, so both are reached through
                                ' reflection with the NonPublic flag.
                                Dim args = Activator.CreateInstance(GetType(SerialDataReceivedEventArgs), Flags, Nothing, {SerialData.Chars}, Nothing)
                                GetType(SerialPort).GetMethod("OnDataReceived", Flags, Nothing, {GetType(SerialDataReceivedEventArgs)}, Nothing).Invoke(port, {args})
                            End If
                        Catch ex As Exception
                        End Try
                        Threading.Thread.Sleep(20)
                    End While
                End Sub)
            watcher.Start()
            Dim xmit = form.GetType().GetMethod("XmitTest", Flags)
            ' XmitTest takes a Short. Indices 0 and 1 appear in the results as COM1 and COM2.
            xmit.Invoke(form, {CShort(0)})
            xmit.Invoke(form, {CShort(1)})
            ' The thread is stopped and joined before lblResults is read, so no event fires during
            ' the assertions.
            watching = False
            watcher.Join()
            Dim results = DirectCast(form.GetType().GetProperty("lblResults", Flags).GetValue(form), Label).Text
            Assert.Contains("COM1 = True", results)
            Assert.Contains("COM2 = False", results)
        Finally
            Environment.CurrentDirectory = saved
            ' The script prints one process id per line, and each one is killed.
            For Each pid In loopback.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Process.GetProcessById(CInt(pid)).Kill()
            Next
        End Try
    End Sub
End Class
