' Starts the stand-in game the way its users do: mono scripts/Game.exe in a copy of the game folder
' that the build lays out, fed one game input a line.
Public Module GameFolder
    Private ReadOnly Built As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../game"))

    ''' <summary>A new game folder: its scripts/Gun_Anim.ini holds ini, or is missing.</summary>
    Public Function NewGame(Optional ByVal ini As String = Nothing) As String
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Process.Start("cp", "-a """ & Built & """ """ & folder & """").WaitForExit()
        File.Delete(IniOf(folder))
        If ini IsNot Nothing Then File.WriteAllText(IniOf(folder), ini)
        Return folder
    End Function

    ''' <summary>A game folder after its first start, which wrote the defaults.</summary>
    Public Function Started() As String
        Dim folder = NewGame()
        Play(folder)
        Return folder
    End Function

    Public Function IniOf(ByVal folder As String) As String
        Return Path.Combine(folder, "scripts/Gun_Anim.ini")
    End Function

    ''' <summary>Starts the game in folder, feeds it the inputs and returns what it shows.</summary>
    Public Function Play(ByVal folder As String, ByVal ParamArray inputs As String()) As String
        Return PlayIn("C", folder, inputs)
    End Function

    ''' <summary>Play on a system whose culture LANG names.</summary>
    Public Function PlayIn(ByVal lang As String, ByVal folder As String, ByVal ParamArray inputs As String()) As String
        Dim start As New ProcessStartInfo("mono", "scripts/Game.exe") With {.WorkingDirectory = folder, .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        start.EnvironmentVariables("LANG") = lang
        Using game = Process.Start(start)
            game.StandardInput.Write(String.Join(vbLf, inputs) & vbLf)
            game.StandardInput.Close()
            Return game.StandardOutput.ReadToEnd()
        End Using
    End Function

    ''' <summary>How often text stands in shown.</summary>
    Public Function Count(ByVal shown As String, ByVal text As String) As Integer
        Return (shown.Length - shown.Replace(text, "").Length) \ text.Length
    End Function
End Module
