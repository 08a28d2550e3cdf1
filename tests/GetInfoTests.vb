''' <summary>
''' Runs the built getInfo.exe under mono in a temporary folder, where a fake wmic script answers
''' the program's hardware queries. It also points http_proxy at a local Python server that logs
''' each request and answers 403 Forbidden. The tests compare the logged posts with strings built
''' from those answers, one post per network adapter, and check how DeckLink device names map to an
''' SDI tag.
''' </summary>
Public Class GetInfoTests
    ''' <summary>
    ''' Runs getInfo.exe as the program runs, with this test's own wmic answers on the PATH and the
    ''' licence-server stand-in behind http_proxy. Returns what getInfo printed and what the server got.
    ''' </summary>
    Private Shared Function RunGetInfo(pnpDevices As String, ByRef requests As String()) As String
        Dim dir = Helpers.NewFolder()
        ' The answers carry punctuation so the expected post shows it turned into underscores, and
        ' the pnpDevices text lands inside printf, so each \n starts a new device line.
        File.WriteAllText(Path.Combine(dir, "wmic.exe"),
            "#!/bin/sh" & vbLf &
            "case ""$*"" in" & vbLf &
            """baseboard get Product,Manufacturer /value"") printf 'Manufacturer=Board&Co.\nProduct=Z/390' ;;" & vbLf &
            """cpu get name"") printf 'Name\nCore i7 @ 3.6GHz' ;;" & vbLf &
            """path win32_VideoController get name"") printf 'Name\nQuadro (P4000)' ;;" & vbLf &
            """Path Win32_PnPEntity Get Description"") printf 'Description\n" & pnpDevices & "' ;;" & vbLf &
            """os get caption /value"") printf 'Caption=Windows 10: Pro' ;;" & vbLf &
            "esac" & vbLf)
        Helpers.Run("chmod", "+x wmic.exe", dir)
        ' Binding to port 0 lets the system pick a free port, which is released for the Python
        ' server to take.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Dim log = Path.Combine(dir, "server.log")
        Dim server = Process.Start("python3", String.Format("""{0}/stubs/licenseserver/server.py"" {1} ""{2}""", Helpers.Root, port, log))
        Try
            ' Gives the server time to start listening before getInfo sends anything.
            Threading.Thread.Sleep(700)
            Dim env As New Dictionary(Of String, String) From {
                {"PATH", dir & ":" & Environment.GetEnvironmentVariable("PATH")},
                {"http_proxy", "http://127.0.0.1:" & port}}
            Dim output = Helpers.Run("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "getInfo.exe"), dir, env)
            ' The log is read only after Run has waited for getInfo to exit.
            requests = File.ReadAllLines(log)
            Return output
        Finally
            ' Killing the server in Finally keeps it from outliving a failed run.
            server.Kill()
        End Try
    End Function

    ''' <summary>The MAC addresses of this machine's network interfaces, as WMI lists them.</summary>
    Private Shared Function MachineMACs() As List(Of String)
        Dim macs As New List(Of String)
        For Each folder In Directory.GetDirectories("/sys/class/net")
            Dim mac = File.ReadAllText(Path.Combine(folder, "address")).Trim().Replace(":", "").ToUpper()
            ' Trimming zeros drops all-zero addresses such as loopback's.
            If mac.Trim("0"c) <> "" Then macs.Add(mac)
        Next
        Return macs
    End Function

    <Fact>
    Public Sub Main_PostsThisMachinesInfoOncePerAdapter_AndSurvivesTheRefusal()
        Dim requests As String() = Nothing
        Dim output = RunGetInfo("PCI Bridge\nBlackmagic DeckLink Quad 2", requests)

        Dim expected = MachineMACs().Select(Function(mac) "POST" & vbTab & "http://license.vendor.example/update_system_info.php" & vbTab &
            "id=" & mac & "&mb_version= Board_Co_\n Z_390 Core i7 _ 3_6GHz Quadro _P4000__SDI-QUAD2&os_version= Windows 10_ Pro" & vbTab & "403 Forbidden")
        Assert.NotEmpty(expected)
        Assert.Equal(expected.OrderBy(Function(s) s), requests.OrderBy(Function(s) s))
        ' Removing every occurrence of the message and dividing the length lost by the message
        ' length counts how often it was printed; for example, 2 occurrences of a 31-character
        ' message remove 62 characters. That count must equal the number of posts, so the program
        ' reports each refusal and keeps going.
        Assert.Equal(requests.Length, (output.Length - output.Replace("request.GetResponse() Exception", "").Length) \ "request.GetResponse() Exception".Length)
    End Sub

    <Theory>
    <InlineData("Blackmagic DeckLink SDI 4K", "SDI-GEN1")>
    <InlineData("DeckLink 8K Pro", "SDI-8KPRO")>
    <InlineData("PCI Bridge", "NO SDI")>
    Public Sub Main_NamesTheDeckLinkGeneration(device As String, sdi As String)
        Dim requests As String() = Nothing
        RunGetInfo(device, requests)
        Assert.All(requests, Sub(request) Assert.Contains("Quadro _P4000__" & sdi & "&os_version=", request))
    End Sub
End Class
