Imports System.IO

Public Module Helpers
    ''' <summary>The repository's root folder, found above the test assembly.</summary>
    Public ReadOnly Property Root As String
        Get
            Dim dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            While Not Directory.Exists(Path.Combine(dir.FullName, "stubs"))
                dir = dir.Parent
            End While
            Return dir.FullName
        End Get
    End Property

    Public Function NewFolder() As String
        Dim dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>Runs a program in a folder with extra environment settings and returns what it printed.</summary>
    Public Function Run(fileName As String, arguments As String, dir As String, Optional env As Dictionary(Of String, String) = Nothing) As String
        Dim info As New ProcessStartInfo(fileName, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = dir}
        If env IsNot Nothing Then
            For Each pair In env
                info.EnvironmentVariables(pair.Key) = pair.Value
            Next
        End If
        Using proc = Process.Start(info)
            Dim output = proc.StandardOutput.ReadToEnd()
            proc.WaitForExit()
            Return output
        End Using
    End Function
End Module
