Imports System.Reflection
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Builds the game as MRGame_Start.Main does and drives it through its own handlers; removes the
''' Score and MRmlSettings files that a test leaves beside the executable.
''' </summary>
Public MustInherit Class GameTest
    Implements IDisposable

    Private Const Hidden As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
    Protected Shared ReadOnly GameFolder As String = Path.GetDirectoryName(GetType(MoonLanding).Assembly.Location)
    Protected Shared ReadOnly ScoreFile As String = Path.Combine(GameFolder, "Score")
    Protected Shared ReadOnly SettingsFile As String = Path.Combine(GameFolder, "MRmlSettings")
    Private ReadOnly games As New List(Of MoonLanding)

    Protected Sub New()
        File.Delete(ScoreFile)
        File.Delete(SettingsFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each game In games
            game.Dispose()
        Next
        File.Delete(ScoreFile)
        File.Delete(SettingsFile)
    End Sub

    ''' <summary>The trial's key, as Check_shareware names it.</summary>
    Friend Shared Function TrialKey() As RegistryKey
        Return Registry.LocalMachine.CreateSubKey("Software\\Microsoft")
    End Function

    ''' <summary>Starts the game and lets the menu buttons slide in.</summary>
    Friend Function Launch() As MoonLanding
        Dim game As New MoonLanding
        games.Add(game)
        Assert.True(game.InitializeGraphics())
        Frames(game, 20)
        Return game
    End Function

    ''' <summary>New from the menu, then the intro frames, so the lander is in flight.</summary>
    Friend Function Fly() As MoonLanding
        Dim game = Launch()
        Tap(game, 200, 180)
        Frames(game, 50)
        Assert.Equal(2, Peek(game, "GameStatus"))
        Return game
    End Function

    Friend Shared Sub Frames(ByVal game As MoonLanding, ByVal count As Integer)
        For i = 1 To count
            game.Render_Menu()
        Next
    End Sub

    Friend Shared Sub Tap(ByVal game As MoonLanding, ByVal x As Integer, ByVal y As Integer)
        GetType(Control).GetMethod("OnMouseDown", Hidden).Invoke(game, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    Friend Shared Sub Press(ByVal game As MoonLanding, ByVal key As Keys)
        GetType(MoonLanding).GetMethod("OnKeyDown", Hidden).Invoke(game, {New KeyEventArgs(key)})
    End Sub

    Friend Shared Function Peek(ByVal game As MoonLanding, ByVal name As String) As Object
        Return GetType(MoonLanding).GetField(name, Hidden).GetValue(game)
    End Function

    Friend Shared Sub Poke(ByVal game As MoonLanding, ByVal name As String, ByVal value As Object)
        GetType(MoonLanding).GetField(name, Hidden).SetValue(game, value)
    End Sub

    ''' <summary>Puts the flying lander at (x, y) with the given gravity, thrust and ACCEL.</summary>
    Friend Shared Sub Place(ByVal game As MoonLanding, ByVal x As Integer, ByVal y As Integer, ByVal gravity As Integer, ByVal thrust As Integer, ByVal accel As Integer)
        Poke(game, "xLan", x)
        Poke(game, "yLan", y)
        Poke(game, "Gravita", gravity)
        Poke(game, "thrust", thrust)
        Poke(game, "ACCEL", accel)
        Poke(game, "decayCounter", 0)
    End Sub

    Friend Shared Sub RunUntil(ByVal game As MoonLanding, ByVal status As Integer)
        For i = 1 To 100
            If CInt(Peek(game, "GameStatus")) = status Then Return
            game.Render_Menu()
        Next
        Assert.Equal(status, Peek(game, "GameStatus"))
    End Sub

    Friend Shared Function Terrain(ByVal game As MoonLanding) As String
        Using bytes As New MemoryStream()
            game.IMG_Surface.Image.Save(bytes, Imaging.ImageFormat.Bmp)
            Return Convert.ToBase64String(Security.Cryptography.MD5.Create().ComputeHash(bytes.ToArray()))
        End Using
    End Function
End Class
