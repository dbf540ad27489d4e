' Stand-in for the game's own part that starts the script hook: not the game. It loads the script
' classes from the game folder's scripts/, then reads one game input a line from standard input
' until its end and hands each to the scripts (the commands are in the README). It shows an
' exception thrown by a script and goes on.
Public Module Start
    Friend Pad As Boolean
    Friend Buttons As New HashSet(Of Integer)
    Friend JustPressed As New HashSet(Of Integer)
    Friend Sticks(3) As Integer
    Private ReadOnly Scripts As New List(Of Script)

    Public Sub Main()
        For Each file In Directory.GetFiles("scripts", "*.dll")
            For Each type In Assembly.LoadFrom(file).GetTypes()
                Try
                    If type.IsSubclassOf(GetType(Script)) Then Scripts.Add(Activator.CreateInstance(type))
                Catch ex As TargetInvocationException
                    Console.WriteLine(ex.InnerException)
                End Try
            Next
        Next
        Dim line = Console.ReadLine()
        Do Until line Is Nothing
            Try
                Command(line.Trim)
            Catch ex As Exception
                Console.WriteLine(ex)
            End Try
            line = Console.ReadLine()
        Loop
    End Sub

    ''' <summary>Carries out one game input.</summary>
    Public Sub Command(ByVal line As String)
        Dim word = line.Split(" "c)
        Select Case word(0)
            Case "tick"
                For i = 1 To If(word.Length > 1, CInt(word(1)), 1)
                    Raise(EventArgs.Empty)
                    JustPressed.Clear()
                Next
            Case "key"
                Raise(New GTA.KeyEventArgs With {.Key = [Enum].Parse(GetType(Keys), word(1), True)})
            Case "hold"
                Game.KeysHeld.Add([Enum].Parse(GetType(Keys), word(1), True))
            Case "free"
                Game.KeysHeld.Remove([Enum].Parse(GetType(Keys), word(1), True))
            Case "pad"
                Pad = word(1) = "on"
            Case "press"
                Buttons.Add(word(1))
                JustPressed.Add(word(1))
            Case "lift"
                Buttons.Remove(word(1))
            Case "stick"
                For i = 0 To 3
                    Sticks(i) = word(i + 1)
                Next
            Case "console"
                Raise(New ConsoleEventArgs With {.Command = line.Substring(8)})
            Case "weapon"
                With Game.Player.Character.Weapons
                    .Held = word(1)
                    .Current.AmmoInClip = word(2)
                    .Current.Ammo = word(3)
                    .Current.MaxAmmoInClip = word(4)
                End With
            Case "object"
                World.CreateObject(word(1), New Vector3(word(2), word(3), word(4)))
            Case "anim"
                Game.Player.Character.Animation.SetName = If(word.Length > 1, word(1), Nothing)
                Game.Player.Character.Animation.Name = If(word.Length > 2, word(2), Nothing)
            Case "draw"
                Raise(New GraphicsEventArgs)
        End Select
    End Sub

    Private Sub Raise(ByVal e As EventArgs)
        For Each script In Scripts
            script.Raise(e)
        Next
    End Sub

    ''' <summary>Shows one call of the game as a line: its name, then its arguments.</summary>
    Friend Sub Show(ByVal name As String, ByVal ParamArray args As Object())
        Dim text As New StringBuilder(name)
        For Each arg In args
            If TypeOf arg Is Double OrElse TypeOf arg Is Single Then arg = CDbl(arg).ToString("0.0###", Globalization.CultureInfo.InvariantCulture)
            text.Append(" " & arg.ToString)
        Next
        Console.WriteLine(text)
    End Sub
End Module
