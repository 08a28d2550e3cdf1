''' <summary>
''' Runs one scenario of a test class in a child process, for handlers that end the process with
''' End: Tests.exe ClassName.SharedSubName [argument...].
''' </summary>
Public Module ChildProcess
    Public Sub Main(ByVal args As String())
        Dim names = args(0).Split("."c)
        GetType(ChildProcess).Assembly.GetType("Tests." & names(0)).GetMethod(names(1)).Invoke(Nothing, args.Skip(1).ToArray())
    End Sub

    ''' <summary>Runs the scenario in a child process in a folder, with extra environment settings; returns what it printed.</summary>
    Public Function RunChild(ByVal scenario As String, ByVal dir As String, Optional ByVal env As Dictionary(Of String, String) = Nothing) As String
        Return Helpers.Run("mono", """" & GetType(ChildProcess).Assembly.Location & """ " & scenario, dir, env)
    End Function
End Module
