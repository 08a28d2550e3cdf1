Imports System
Imports System.IO
Imports System.Management 
Imports System.Text 
Imports System.Net

''' <summary>
''' Collects a hardware and OS fingerprint and posts it once per network adapter MAC address to a
''' license server. Main runs five WMI queries through wmic.exe in turn: motherboard, CPU, video
''' controller, PnP devices checked for a capture card, and OS caption. Each result comes back
''' through a ByRef string, and each query also echoes its raw output to the console.
''' CleanString4Paths flattens punctuation in four of those results. GetMACs then gathers the
''' adapter addresses, and UpdateDB sends one form-encoded POST for each address, carrying the same
''' hardware fields every time.
''' </summary>
Module Module1

    Sub Main()

        Dim sMB As String = ""
        Call GetMB_Info(sMB)

        Dim sCPU As String = ""
        Call GetCPU_Info(sCPU)
        
        Dim sGFX As String = ""
        Call GetGFX_Info(sGFX)

        Dim sSDI As String = ""
        Call GetSDI_Info(sSDI)

        ' The SDI tag is folded into the graphics field, so the server receives e.g. "GPU A_NO
        ' SDI" inside mb_version rather than as a separate field.
        sGFX = sGFX & "_" & sSDI

        Dim sOS As String = ""
        Call GetOS_Info(sOS)

        ' Each getter assigns "{}" when its cleaned result is blank, so both strings are non-empty
        ' whenever the getters return normally. The non-short-circuit And evaluates both sides,
        ' which is harmless here.
        If sMB <> "" And sOS <> "" Then
            ' Starts as an empty array rather than Nothing. If GetMACs finds no address and leaves
            ' it untouched, UpdateDB's loop then runs zero times.
            Dim sMACs As String() = {}
            Call GetMACs(sMACs)
            Call UpdateDB(sMACs, sMB, sOS, sCPU, sGFX)
        End If

    End Sub

    ''' <summary>
    ''' Runs the same start, read and wait-free pattern as the other getters and matches the device
    ''' descriptions after uppercasing them. The If order sets precedence: a machine listing both a
    ''' "DeckLink Quad" and a "DeckLink SDI" device is tagged SDI-QUAD2.
    ''' </summary>
    Private Sub GetSDI_Info(ByRef sSDI As String) 


        Dim _Process As New Process()
        Dim _Info As New ProcessStartInfo("wmic.exe", "Path Win32_PnPEntity Get Description")
        Dim _Result As String = ""

        _Info.UseShellExecute = False
        _Info.RedirectStandardOutput = True
        _Process.StartInfo = _Info

        _Process.Start()

        Using _Reader As System.IO.StreamReader = _Process.StandardOutput
            _Result = _Reader.ReadToEnd()
        End Using

        Console.WriteLine(_Result)

        ' Uppercasing makes the Contains tests case-insensitive against WMI's mixed-case
        ' descriptions.
        _Result = _Result.Trim.ToUpper

        If _Result.Contains("DECKLINK QUAD") Then
            Console.WriteLine("GEN 2 Decklink Found.") : sSDI = "SDI-QUAD2"
        ElseIf _Result.Contains("DECKLINK SDI") Then
            Console.WriteLine("GEN 1 Decklink Found.") : sSDI = "SDI-GEN1"
        ElseIf _Result.Contains("DECKLINK 8K") Then
            Console.WriteLine("GEN 3 Decklink Found.") : sSDI = "SDI-8KPRO" 
        Else : Console.WriteLine("Decklink NOT Found.") : sSDI = "NO SDI"
        End If


    End Sub

    Private Sub GetGFX_Info(ByRef sGFX As String)

        Dim _Process As New Process()
        Dim _Info As New ProcessStartInfo("wmic.exe", "path win32_VideoController get name")
        Dim _Result As String = ""

        _Info.UseShellExecute = False
        _Info.RedirectStandardOutput = True
        _Process.StartInfo = _Info

        _Process.Start()

        Using _Reader As System.IO.StreamReader = _Process.StandardOutput
            _Result = _Reader.ReadToEnd()
        End Using

        Console.WriteLine(_Result)

        ' Example: output "Name  \r\nGPU A  \r\n" becomes "Name  \r\nGPU A" after trimming.
        ' Replacing the header gives "   \r\nGPU A", and the second Trim leaves "GPU A". The
        ' Replace also hits "Name" anywhere inside a device name. Several controllers stay joined
        ' by their line breaks.
        _Result = _Result.Trim()
        _Result = _Result.Replace("Name", " ")
        _Result = _Result.Trim()
        _Result = CleanString4Paths(_Result)

        If _Result.Trim = "" Then
            _Result = "{}"
        End If

        sGFX = _Result

    End Sub

    Private Sub GetCPU_Info(ByRef sCPU As String)

        Dim _Process As New Process()
        Dim _Info As New ProcessStartInfo("wmic.exe", "cpu get name")
        Dim _Result As String = ""

        _Info.UseShellExecute = False
        _Info.RedirectStandardOutput = True
        _Process.StartInfo = _Info

        _Process.Start()

        Using _Reader As System.IO.StreamReader = _Process.StandardOutput
            _Result = _Reader.ReadToEnd()
        End Using

        Console.WriteLine(_Result)

        ' Same header-stripping sequence as GetGFX_Info, applied to the "Name" column of the CPU
        ' query.
        _Result = _Result.Trim()
        _Result = _Result.Replace("Name", " ")
        _Result = _Result.Trim()
        _Result = CleanString4Paths(_Result)

        If _Result.Trim = "" Then
            _Result = "{}"
        End If

        sCPU = _Result

    End Sub

    Private Sub GetMB_Info(ByRef sMB As String) 


        Dim _Process As New Process()
        Dim _Info As New ProcessStartInfo("wmic.exe", "baseboard get Product,Manufacturer /value")
        Dim _Result As String = ""

        _Info.UseShellExecute = False
        _Info.RedirectStandardOutput = True
        _Process.StartInfo = _Info

        _Process.Start()

        Using _Reader As System.IO.StreamReader = _Process.StandardOutput
            _Result = _Reader.ReadToEnd()
        End Using

        Console.WriteLine(_Result)

        ' With /value the output is "Manufacturer=M\r\n\r\nProduct=P" style. The keys become
        ' spaces and no trailing Trim follows, so the value keeps a leading space and embedded
        ' line breaks, e.g. " M\r\n\r\n P".
        _Result = _Result.Trim()
        _Result = _Result.Replace("Manufacturer=", " ")
        _Result = _Result.Replace("Product=", " ")
        _Result = CleanString4Paths(_Result)

        If _Result.Trim = "" Then
            _Result = "{}"
        End If

        sMB = _Result

    End Sub


    Private Sub GetOS_Info(ByRef sOS As String) 

        Dim _Process As New Process()
        Dim _Info As New ProcessStartInfo("wmic.exe", "os get caption /value")
        Dim _Result As String = ""

        _Info.UseShellExecute = False
        _Info.RedirectStandardOutput = True
        _Process.StartInfo = _Info

        _Process.Start()

        Using _Reader As System.IO.StreamReader = _Process.StandardOutput
            _Result = _Reader.ReadToEnd()
        End Using

        Console.WriteLine(_Result)

        ' Only the key is replaced, so the caption keeps a leading space after the substitution.
        _Result = _Result.Trim()
        _Result = _Result.Replace("Caption=", " ")
        _Result = CleanString4Paths(_Result)

        If _Result.Trim = "" Then
            _Result = "{}"
        End If
        
        sOS = _Result


    End Sub

    ''' <summary>
    ''' Returns True only when at least one address was stored. Main ignores the Boolean and relies
    ''' on returnMACs being reassigned.
    ''' </summary>
    Private Function GetMACs(ByRef returnMACs() As String) As Boolean


        Dim query As New System.Management.ManagementObjectSearcher()
        Dim objs As System.Management.ManagementObjectCollection = Nothing
        Dim obj As New System.Management.ManagementObject()

        Dim bError As Boolean = False

        Dim strError As String 

        ' This query gets all Network Adaptors.
        Try
            query = New System.Management.ManagementObjectSearcher("Select * From Win32_NetworkAdapter")

            ' This collection should contain all Win32_NetworkAdaptor objects.
            objs = query.Get()

        Catch ex As System.Exception

            ' Catch unexpected exceptions and keep the error message.
            strError = ex.Message 

            ' Leaves returnMACs as the caller passed it, so UpdateDB then sees the caller's empty
            ' array.
            GetMACs = False

            Exit Function

        End Try


        ' Exit if error occured trying to retrieve network adaptor information.
        If Not bError Then

            Dim i As Integer
            Dim macs() As String = Nothing
            Dim mcount As Integer = 0

            ' Enumerate the collection.
            For Each obj In objs

                ' Make sure the object contains a MACAddress 
                ' and add to our running list.
                If Not obj("MACAddress") Is Nothing Then
                    ' Adapters without a Description are skipped even when they have a MAC,
                    ' because the RAS filter below needs the text.
                    If Not obj("Description") Is Nothing Then
                        Dim sDescription As String = obj("Description").ToString

                        ' Do not include RAS MAC Addresses
                        If Not sDescription.Trim.ToUpper.Contains("RAS") Then
                            ' Add the MAC to our running list.
                            ReDim Preserve macs(mcount)

                            Try
                                macs(mcount) = obj("MACAddress").ToString
                                mcount = mcount + 1
                            Catch ex As Exception

                            End Try

                        End If
                    End If
                End If
            Next

            query.Dispose()
            obj.Dispose()


            ' Strip non-numeric chars from Mac Addresses.
            Dim mac As String = ""
            If Not macs Is Nothing Then

                For i = 0 To macs.Length - 1

                   
                    ' Example: "00:1A:2B:3C:4D:5E" becomes "001A2B3C4D5E". Dash and dot separators
                    ' are removed the same way.
                    If Not macs(i) Is Nothing Then
                        mac = macs(i).Replace(":", "")
                        mac = mac.Replace("-", "")
                        mac = mac.Replace(".", "")
                        macs(i) = mac
                    End If

                Next i

                returnMACs = macs

                Return True

            Else

                Return False

            End If

        End If

    End Function 

    ''' <summary>
    ''' Each non-empty MAC gets its own request with identical hardware fields. Every failure path
    ''' uses Exit Sub rather than skipping to the next item, so one failed request stops the uploads
    ''' for all remaining MACs.
    ''' </summary>
    Private Sub UpdateDB(ByRef _MAC_Addresses() As String, sMB_Info As String, sOS_Info As String, sCPU_Info As String, sGFX_Info As String)

          If Not _MAC_Addresses Is Nothing  Then

            For Each sMAC as String In _MAC_Addresses

                If Not String.IsNullOrEmpty(sMAC) Then

                    Dim sProc As String = "http://license.vendor.example/update_system_info.php"

                    Dim request As WebRequest = Nothing

                    Dim isError As Boolean = False

                    Try
                        request = WebRequest.Create(sProc)
                    Catch ex As Exception

                        If Not ex.Message Is Nothing Then
                            Console.WriteLine("WebRequest.Create Exception")
                        End If

                        isError = True
                    End Try

                    ' Avoid dogging the system if the call fails
                    If (isError) Then

                        Exit Sub

                    Else

                        If request Is Nothing Then
                            Exit Sub
                        End If

                    End If

                    ' Sends the credentials with the first request instead of waiting for a 401
                    ' challenge.
                    request.PreAuthenticate = True

                    ' Create network credentials to access the licence server
                    Dim networkCredential As NetworkCredential = New NetworkCredential("<username>", "<password>")

                    request.Credentials = networkCredential

                    ' Set the Method property of the request to POST.
                    request.Method = "POST"

                    ' Create POST data and convert it to a byte array.
                    Dim postData As String = "id=" & sMAC.Trim().ToUpper() & "&mb_version=" & sMB_Info & " " & sCPU_Info &  " " & sGFX_Info & "&os_version=" & sOS_Info
                    ' ContentLength must be the UTF-8 byte count, not postData.Length, because
                    ' non-ASCII characters in device names take more than one byte.
                    Dim byteArray As Byte() = Encoding.UTF8.GetBytes(postData)

                    ' Set the ContentType property of the WebRequest.
                    request.ContentType = "application/x-www-form-urlencoded"
                    ' Set the ContentLength property of the WebRequest.
                    request.ContentLength = byteArray.Length

                    ' Get the request stream.
                    Dim dataStream As Stream = Nothing

                    Try
                         ' Get the request stream.
                        dataStream = request.GetRequestStream()

                    Catch ex As Exception

                        Console.WriteLine("request.GetRequestStream Exception")

                        isError = True

                    End Try

                    If (isError) Then

                        Exit Sub

                    Else

                        If dataStream Is Nothing Then
                            Exit Sub
                        End If

                    End If

                    Dim response as WebResponse

                    ' Write the data to the request stream.
                    dataStream.Write(byteArray, 0, byteArray.Length)
                    ' Close the Stream object.
                    dataStream.Close()

                    ' Get the response.
                    Try

                        ' The body is read to completion and then discarded. Only the status
                        ' description is shown. If the response is not an HttpWebResponse, the
                        ' CType throws and lands in the Catch below.
                        response = request.GetResponse()

                        ' Print the status.
                        Console.WriteLine(CType(response, HttpWebResponse).StatusDescription)
                        ' Get the stream containing content returned by the server.
                        dataStream = response.GetResponseStream()
                        ' Open the stream using a StreamReader for easy access.
                        Dim reader As New StreamReader(dataStream)
                        ' Read the content.
                        Dim responseFromServer As String = reader.ReadToEnd()


                        reader.Close()

                        dataStream.Close()
                        response.Close()

                    Catch ex As Exception

                        Console.WriteLine("request.GetResponse() Exception")

                        dataStream.Close()

                    End Try

                    dataStream.Close()

                End If

            Next

        End If



    End Sub

    ''' <summary>
    ''' Replaces each listed punctuation character with "_" one at a time. Letters, digits, spaces,
    ''' hyphens and line breaks are left alone. Example: "Corp. (R)" becomes "Corp_ _R_".
    ''' </summary>
    Public Function CleanString4Paths(Text2Clean As String) As String
        Dim sDirPath As String = Text2Clean
        
        sDirPath = sDirPath.Replace("\", "_")
        sDirPath = sDirPath.Replace("/", "_")
        sDirPath = sDirPath.Replace(":", "_")
        sDirPath = sDirPath.Replace("~", "_")
        sDirPath = sDirPath.Replace("`", "_")
        sDirPath = sDirPath.Replace("!", "_")
        sDirPath = sDirPath.Replace("@", "_")
        sDirPath = sDirPath.Replace("#", "_")
        sDirPath = sDirPath.Replace("$", "_")
        sDirPath = sDirPath.Replace("%", "_")
        sDirPath = sDirPath.Replace("^", "_")
        sDirPath = sDirPath.Replace("&", "_")
        sDirPath = sDirPath.Replace("*", "_")
        sDirPath = sDirPath.Replace("(", "_")
        sDirPath = sDirPath.Replace(")", "_")
        sDirPath = sDirPath.Replace("=", "_")
        sDirPath = sDirPath.Replace("+", "_")
        sDirPath = sDirPath.Replace("|", "_")
        sDirPath = sDirPath.Replace("'", "_")
        sDirPath = sDirPath.Replace(";", "_")
        sDirPath = sDirPath.Replace("?", "_")
        sDirPath = sDirPath.Replace(">", "_")
        sDirPath = sDirPath.Replace(".", "_")
        sDirPath = sDirPath.Replace("<", "_")
        sDirPath = sDirPath.Replace(",", "_")
        ' ControlChars.Quote is the double-quote character, which cannot be written inline as
        ' easily as the others.
        sDirPath = sDirPath.Replace(ControlChars.Quote, "_")
        

        Return sDirPath
    End Function


End Module
