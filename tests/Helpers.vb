' The display tests share the user32 stand-in's file setting and the working folder.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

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

    ''' <summary>Points the user32 stand-in at a new displays file holding these lines; returns its path.</summary>
    Public Function UseDisplays(ParamArray lines As String()) As String
        Dim file = Path.Combine(NewFolder(), "displays.txt")
        IO.File.WriteAllLines(file, lines)
        Environment.SetEnvironmentVariable("USER32_DISPLAYS", file)
        Return file
    End Function

    ''' <summary>The stand-in's sample: two attached 1280x1024 displays side by side, the first primary, and a detached one.</summary>
    Public Function UseSampleDisplays() As String
        Return UseDisplays(File.ReadAllLines(Path.Combine(Root, "stubs/user32/displays.txt")))
    End Function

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
