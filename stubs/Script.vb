' Stand-in for the game's .NET script hook, namespace GTA: not the real hook. It gives a script its
' base class, its events, its settings file and the player, and only what the script calls.
Namespace GTA

    Public Class KeyEventArgs
        Inherits EventArgs
        Public Key As Keys
    End Class

    Public Class GraphicsEventArgs
        Inherits EventArgs
        Public Graphics As New Graphics
    End Class

    Public Class ConsoleEventArgs
        Inherits EventArgs
        Public Command As String
    End Class

    Public Class Script
        Public Event Tick As EventHandler
        Public Event KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Public Event PerFrameDrawing(ByVal sender As Object, ByVal e As GraphicsEventArgs)
        Public Event ConsoleCommand(ByVal sender As Object, ByVal e As ConsoleEventArgs)

        ''' <summary>Milliseconds between ticks in the game; here a tick comes with each `tick` input.</summary>
        Public Interval As Integer

        ''' <summary>The INI named after the script's assembly, in the scripts folder.</summary>
        Public Settings As SettingsFile

        Public Sub New()
            Settings = New SettingsFile("scripts/" & [GetType]().Assembly.GetName().Name & ".ini")
        End Sub

        Public ReadOnly Property Player As Player
            Get
                Return Game.Player
            End Get
        End Property

        ''' <summary>Holds the script that long.</summary>
        Public Sub Wait(ByVal ms As Integer)
            Threading.Thread.Sleep(ms)
        End Sub

        Public Function Exists(ByVal thing As Object) As Boolean
            Return thing IsNot Nothing
        End Function

        ''' <summary>Raises the event that fits the arguments; any other EventArgs is a tick.</summary>
        Friend Sub Raise(ByVal e As EventArgs)
            If TypeOf e Is KeyEventArgs Then
                RaiseEvent KeyDown(Me, e)
            ElseIf TypeOf e Is GraphicsEventArgs Then
                RaiseEvent PerFrameDrawing(Me, e)
            ElseIf TypeOf e Is ConsoleEventArgs Then
                RaiseEvent ConsoleCommand(Me, e)
            Else
                RaiseEvent Tick(Me, e)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' SetValue holds a value until Save writes it; a Get returns a held value, else the file's
    ''' current value, else the default. The file is read and written through the Kernel32 stand-in.
    ''' </summary>
    Public Class SettingsFile
        Private Declare Auto Function GetPrivateProfileString Lib "Kernel32" (ByVal section As String, ByVal key As String, ByVal def As String, ByVal result As StringBuilder, ByVal size As Integer, ByVal file As String) As Integer
        Private Declare Auto Function WritePrivateProfileString Lib "Kernel32" (ByVal section As String, ByVal key As String, ByVal value As String, ByVal file As String) As Integer

        Private ReadOnly File As String
        Private ReadOnly Held As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(ByVal file As String)
            Me.File = file
        End Sub

        Public Function GetValueString(ByVal name As String, ByVal category As String, ByVal def As String) As String
            Dim result As New StringBuilder(500)
            If Held.ContainsKey(category & "]" & name) Then Return Held(category & "]" & name)
            GetPrivateProfileString(category, name, def, result, 500, File)
            Return result.ToString
        End Function

        Public Function GetValueFloat(ByVal name As String, ByVal category As String, ByVal def As Single) As Single
            Return Single.Parse(GetValueString(name, category, def.ToString(Globalization.CultureInfo.InvariantCulture)), Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Function GetValueInteger(ByVal name As String, ByVal category As String, ByVal def As Integer) As Integer
            Return CInt(GetValueString(name, category, def))
        End Function

        Public Function GetValueKey(ByVal name As String, ByVal category As String, ByVal def As Keys) As Keys
            Return [Enum].Parse(GetType(Keys), GetValueString(name, category, def.ToString))
        End Function

        Public Sub SetValue(ByVal name As String, ByVal category As String, ByVal value As Object)
            Held(category & "]" & name) = value.ToString
        End Sub

        Public Sub Save()
            For Each pair In Held
                WritePrivateProfileString(pair.Key.Split("]"c)(0), pair.Key.Split("]"c)(1), pair.Value, File)
            Next
            Held.Clear()
        End Sub
    End Class

End Namespace
