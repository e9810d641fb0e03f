Module MRGame_Start
    Public Sub Main()
        ' Graphics must start before Application.Run; on failure the form is never shown and Main
        ' simply returns.
        Dim game As New MoonLanding

        ' Try to initialize Direct3D/Graphics stuff.
        If (Not game.InitializeGraphics()) Then
            ' If it failed, inform the user and exit the application.
            MessageBox.Show("Could not initialize Direct3D.")
            Return
        End If

        ' Otherwise, we're ready to run the game, and that's all this does.
        Application.Run(game)
    End Sub
End Module
