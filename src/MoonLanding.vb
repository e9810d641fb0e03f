' Runs a full-screen Direct3D lunar-lander game for Windows Mobile. The game has a menu with
' sliding buttons, a score list, a flag picker, a license keypad and the landing game itself.
' Timer1 calls Render_Menu on each tick; it draws the screen picked by MainScreen, and on the game
' screen it passes a second sprite to Render_Game for physics, collision, animation and scoring.
' MoonLanding_MouseDown and OnKeyDown change MainScreen, GameStatus, thrust and lateral, and the
' next frame reads them. InitializeGraphics must run before any frame is drawn, because it creates
' the device, sprites and fonts and then loads settings, scores, buttons and textures.
Imports System.Drawing.Imaging
Imports System.IO
Imports Microsoft.WindowsMobile.DirectX
Imports Microsoft.WindowsMobile.DirectX.Direct3D
Imports Microsoft.Win32

Partial Class MoonLanding
    Public Sub New()
        InitializeComponent()

        ' Borderless, maximized, with no menu or control box, so the Direct3D scene covers the
        ' whole screen.
        Me.Text = "CALVINEX MoonLanding"
        Me.MinimizeBox = False
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.ControlBox = False
        Me.Menu = Nothing

    End Sub
    '-------------------------------    VAR -----------------------------
    Dim MRDevice As Device = Nothing
    Dim VBuffer As VertexBuffer = Nothing
    ''' <summary>
    ''' Filled in InitializeGraphics and passed to the device constructor.
    ''' </summary>
    Dim PParameters As New PresentParameters()
    ''' <summary>
    ''' Points for the last landing. Render_Game computes it once per win and shows it on the result
    ''' frame.
    ''' </summary>
    Dim Winpoint As Integer
    ''' <summary>
    ''' Batch for the backgrounds, menu buttons, text and flags. Render_Menu opens and closes it
    ''' every frame.
    ''' </summary>
    Dim MRsprite As Direct3D.Sprite
    ''' <summary>
    ''' Used only inside Render_Game. Its batch begins after the menu batch ends, so the lander and
    ''' HUD draw over the terrain.
    ''' </summary>
    Dim MRSPrite_lander As Direct3D.Sprite
    ''' <summary>
    ''' Size of one cell in the 256 x 256 lander sheet, which gives 4 x 4 cells. Also the x offset
    ''' of the right-foot collision sample.
    ''' </summary>
    Dim SprW As Integer = 64
    Dim SprH As Integer = 64
    Dim MRBackMenu, MRBackGame As Texture
    ''' <summary>
    ''' Six buttons. Indexes 0 to 4 are new game, scores, country, licenses and exit on the main
    ''' menu; index 5 is the return button on the other screens. Button_Setup creates them before
    ''' Load_All_Textures assigns their textures.
    ''' </summary>
    Private MRB() As MRButton = New MRButton(5) {}
    Dim ButEmpty As Texture
    Dim ButCanc As Texture
    Dim ButOK As Texture
    Dim MRLander As Texture
    Dim MRFlags As Texture

    Dim MRSpriteFlag As SpriteFlags
    Dim d3dFont_Med As Microsoft.WindowsMobile.DirectX.Direct3D.Font
    Dim d3dFont_BIG As Microsoft.WindowsMobile.DirectX.Direct3D.Font
    ''' <summary>
    ''' Flight state. xLan and yLan are the lander's top-left screen position; Gravita is the
    ''' per-frame pull; Perso and vinto count the crash and win animations down from 50;
    ''' decayCounter counts frames until thrust and lateral decay; Petrol is fuel.
    ''' </summary>
    Dim xLan, yLan, Gravita, lateral, thrust, Perso, vinto, decayCounter, Petrol As Integer
    ''' <summary>
    ''' True only on level 10. It swaps the terrain background and the landed sprites.
    ''' </summary>
    Dim cheese As Boolean
    Dim levelX As Integer
    ''' <summary>
    ''' Screen shown: 0 or 1 main menu, 2 scores, 3 country, 4 license, 5 game.
    ''' </summary>
    Dim MainScreen As Integer
    Dim STR_License As String
    ''' <summary>
    ''' Index of the chosen flag, 0 to 155, in the flag sheet. BandieraX and BandieraY move the
    ''' chosen flag toward (400, 160) on the country screen.
    ''' </summary>
    Dim Bandiera As Integer = 58
    Dim BandieraX As Integer = 400
    Dim BandieraY As Integer = 160
    ''' <summary>
    ''' 1 intro countdown, 2 flying, 3 life lost and waiting for input, 4 game over, 5 landed and
    ''' waiting for input.
    ''' </summary>
    Dim GameStatus As Integer
    ''' <summary>
    ''' Frames left in the intro. Start_Level sets it to 50. OnKeyDown ignores flight keys while it
    ''' is above 0.
    ''' </summary>
    Dim GameStatus_counter As Integer
    Dim lives As Integer
    ''' <summary>
    ''' Frames between thrust and lateral decay steps. Start_Level sets 15 minus the level, never
    ''' below 4.
    ''' </summary>
    Dim Parametro_fly As Integer
    ''' <summary>
    ''' Upper limit that OnKeyDown puts on thrust.
    ''' </summary>
    Dim ParMAX As Integer
    ''' <summary>
    ''' Added to the radius of each hole in CreateSurface_game. It shrinks with level, down to 64.
    ''' </summary>
    Dim Par_dim_hole As Integer
    ''' <summary>
    ''' Width of the random sideways step between holes, growing with level up to 60.
    ''' </summary>
    Dim par_move_hole As Integer
    ''' <summary>
    ''' Counts frames of net falling. ACCEL \ 20 is added to the drop, and a landing with net pull 3
    ''' or 4 counts only when it is under 10.
    ''' </summary>
    Dim ACCEL As Integer
    Dim Punti As Integer
    ''' <summary>
    ''' time1 marks the start of flight; time2 follows the clock until landing. Their difference in
    ''' seconds is shown and used for the win score.
    ''' </summary>
    Dim time1, time2 As Date
    ''' <summary>
    ''' Screen size in pixels. It sizes the backgrounds, centered text rectangles and the terrain
    ''' bitmap width.
    ''' </summary>
    Dim DimW As Integer = 480
    Dim DimH As Integer = 640
    '-------------------------------------------------- Function --------------------------------------
    Public Function InitializeGraphics() As Boolean
        'Inizializza DirectX e device
        Try
            'Creates a DirectX MRDevice
            PParameters.Windowed = True
            ' Discard lets the driver drop the back buffer after each Present; every frame clears
            ' and redraws it anyway.
            PParameters.SwapEffect = Microsoft.WindowsMobile.DirectX.Direct3D.SwapEffect.Discard
            ' A 16-bit depth buffer is created along with the device.
            PParameters.EnableAutoDepthStencil = True
            PParameters.AutoDepthStencilFormat = Microsoft.WindowsMobile.DirectX.Direct3D.DepthFormat.D16
            MRDevice = New Microsoft.WindowsMobile.DirectX.Direct3D.Device(0, Microsoft.WindowsMobile.DirectX.Direct3D.DeviceType.Default, Me, Microsoft.WindowsMobile.DirectX.Direct3D.CreateFlags.None, PParameters)
            ' Standard alpha blending (source alpha, inverse source alpha), so transparent texels
            ' in sprites let the background show through.
            MRDevice.RenderState.SourceBlend = Microsoft.WindowsMobile.DirectX.Direct3D.Blend.SourceAlpha
            MRDevice.RenderState.DestinationBlend = Microsoft.WindowsMobile.DirectX.Direct3D.Blend.InverseSourceAlpha
            MRDevice.RenderState.AlphaBlendEnable = True
            'Add evenhandler
            AddHandler MRDevice.DeviceReset, AddressOf Me.OnResetDevice
            'create sprites
            MRsprite = New Direct3D.Sprite(MRDevice)
            ' Both sprites and both fonts are tied to MRDevice and must be created after it.
            MRSPrite_lander = New Direct3D.Sprite(MRDevice)
            'Create fonts
            d3dFont_Med = New Microsoft.WindowsMobile.DirectX.Direct3D.Font(MRDevice, New System.Drawing.Font("Tahoma", 10, FontStyle.Bold))
            d3dFont_BIG = New Microsoft.WindowsMobile.DirectX.Direct3D.Font(MRDevice, New System.Drawing.Font("Tahoma", 16, FontStyle.Bold))
            ' The handlers are called directly once with the new device as sender, so the cull
            ' mode is set now and again on each later DeviceReset.
            OnCreateDevice(MRDevice, Nothing)
            OnResetDevice(MRDevice, Nothing)
            'Function to init Other var
            InitializeSoftware()
        Catch ex As Exception
            ' Any failure shows the message and returns False, and the later loading steps are
            ' skipped.
            MsgBox(ex.Message)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' The order matters. LoadSettings sets STR_License first, because ResetButtons (through
    ''' Button_Setup) asks Check_shareware which layout to use. The buttons must exist before
    ''' Load_All_Textures writes into MRB(i).TextureX.
    ''' </summary>
    Sub InitializeSoftware()
        'Function to init other var and settings
        LoadSettings()
        ' Fills LSCore, whose first three columns the scores screen prints.
        MRSCores.Load_Score(LSCore)
        Button_Setup()
        Load_All_Textures()
    End Sub
    Sub Load_All_Textures()
        ' Each texture is loaded from an embedded resource at the given pixel size and format.
        MRBackMenu = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Menu_Back, DimW, DimH, System.Drawing.Imaging.ImageFormat.Jpeg)
        MRBackGame = MRLib.Load_Texture_Stream(MRDevice, My.Resources.back_moon, DimW, DimH, System.Drawing.Imaging.ImageFormat.Jpeg)
        MRFlags = MRLib.Load_Texture_Stream(MRDevice, My.Resources.flags, 384, 222, System.Drawing.Imaging.ImageFormat.Gif)
        ButEmpty = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_empty, 56, 55, System.Drawing.Imaging.ImageFormat.Gif)
        ButCanc = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_canc, 56, 55, System.Drawing.Imaging.ImageFormat.Gif)
        ButOK = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_OK, 116, 55, System.Drawing.Imaging.ImageFormat.Gif)
        ' Button textures are stored on the buttons themselves, so Render_Menu draws each one at
        ' that button's current position.
        MRB(0).TextureX = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_new, 300, 90, System.Drawing.Imaging.ImageFormat.Jpeg)
        MRB(1).TextureX = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_Scores, 300, 90, System.Drawing.Imaging.ImageFormat.Jpeg)
        MRB(2).TextureX = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_Country, 300, 90, System.Drawing.Imaging.ImageFormat.Jpeg)
        MRB(3).TextureX = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_licenses, 300, 90, System.Drawing.Imaging.ImageFormat.Jpeg)
        MRB(4).TextureX = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_Exit, 150, 50, System.Drawing.Imaging.ImageFormat.Jpeg)
        MRB(5).TextureX = MRLib.Load_Texture_Stream(MRDevice, My.Resources.menu_Return, 150, 50, System.Drawing.Imaging.ImageFormat.Jpeg)

        ' The lander sheet uses a transparent key. Its 256 x 256 size holds the 16 cells (4 x 64
        ' px per row) that Get_Lander_Sprite indexes.
        MRLander = MRLib.Load_Texture_Stream_Transparent(MRDevice, My.Resources.Sprites01, 256, 256, System.Drawing.Imaging.ImageFormat.Bmp)
    End Sub
    ''' <summary>
    ''' Creates the six buttons, lays them out and starts the render timer.
    ''' </summary>
    Sub Button_Setup()
        Dim i As Integer
        For i = 0 To 5
            MRB(i) = New MRButton
        Next
        ResetButtons()
        ' From here on, each tick draws a frame through Render_Menu. A 1 ms interval asks for
        ' ticks as fast as the timer allows.
        Timer1.Enabled = True
        Timer1.Interval = 1
    End Sub
    ''' <summary>
    ''' Returns to the main menu. Buttons 0 and 2 start off the left edge at x -205 and buttons 1
    ''' and 3 start at x 395, and Render_Menu slides all four to x 95.
    ''' </summary>
    Sub ResetButtons()
        'Funzione che gestisce y, x e visibile, attivo, dei vari bottoni 
        MainScreen = 0
        ' Check_shareware returns -1 only when the license matches. In that case the licenses
        ' button is hidden and the other three are spaced over the freed row.
        If Check_shareware() <> -1 Then
            'Shareware
            ' paramentri Bottone = (x, y, width, height, visibile(t/f) )
            MRB(0).SetButton(-205, 140, 300, 90, True)
            MRB(1).SetButton(395, 250, 300, 90, True)
            MRB(2).SetButton(-205, 360, 300, 90, True)
            MRB(3).SetButton(395, 470, 300, 90, True)
            ' Exit and Return share the bottom-left slot. Render_Menu draws Exit (index 4) only on
            ' menu screens and Return (index 5) only on the sub-screens.
            MRB(4).SetButton(8, 580, 150, 50, True)
            MRB(5).SetButton(8, 580, 150, 50, True)
        Else
            'Versione piena
            ' paramentri Bottone = (x, y, width, height, visibile(t/f) )
            MRB(0).SetButton(-205, 140, 300, 90, True)
            MRB(1).SetButton(395, 305, 300, 90, True)
            MRB(2).SetButton(-205, 470, 300, 90, True)
            MRB(3).SetButton(395, 470, 300, 90, False)
            MRB(4).SetButton(8, 580, 150, 50, True)
            MRB(5).SetButton(8, 580, 150, 50, True)

        End If
    End Sub
    ''' <summary>
    ''' Releases every texture, the buttons and the device, stops the timer and ends the
    ''' application. Textures go before the device they were created on.
    ''' </summary>
    Public Sub Close_Directx()
        'Clear Textures
        If Not MRBackMenu Is Nothing Then MRBackMenu.Dispose()
        MRBackMenu = Nothing
        If Not MRBackGame Is Nothing Then MRBackGame.Dispose()
        MRBackGame = Nothing
        If Not MRFlags Is Nothing Then MRFlags.Dispose()
        MRFlags = Nothing
        If Not ButEmpty Is Nothing Then ButEmpty.Dispose()
        ButEmpty = Nothing
        If Not ButCanc Is Nothing Then ButCanc.Dispose()
        ButCanc = Nothing
        If Not ButOK Is Nothing Then ButOK.Dispose()
        ButOK = Nothing
        ' If a button entry is already Nothing, reading its TextureX throws. The empty catch ends
        ' the loop so the lander texture and device are still released.
        Try
            For i = 0 To 5
                If Not MRB(i).TextureX Is Nothing Then MRB(i).TextureX.Dispose()
                MRB(i) = Nothing
            Next
        Catch ex As Exception

        End Try
        If Not MRLander Is Nothing Then MRLander.Dispose()
        MRLander = Nothing
        'Clear Dx
        If Not MRDevice Is Nothing Then MRDevice.Dispose()
        MRDevice = Nothing
        ' Stops Timer1 before Application.Exit, so the timer does not draw with the released
        ' device.
        Me.Timer1.Enabled = False
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Chooses video memory when the device supports vertex buffers there, and system memory
    ''' otherwise.
    ''' </summary>
    Private Sub OnCreateDevice(ByVal sender As Object, ByVal e As EventArgs)
        Dim D3DDev1 As Direct3D.Device = CType(sender, Direct3D.Device)
        Dim DCaps As Caps = D3DDev1.DeviceCaps
        Dim Pool1 As Pool
        ' Use vidmem for vertex buffer if supported, else use sysmem
        If DCaps.SurfaceCaps.SupportsVidVertexBuffer = True Then
            'Is supported so we can use do so
            Pool1 = Pool.VideoMemory
        Else
            'Not supported
            Pool1 = Pool.SystemMemory
        End If
    End Sub
    ''' <summary>
    ''' Turns culling off. Runs once at start and on every DeviceReset, so the setting is applied
    ''' again after a reset.
    ''' </summary>
    Private Sub OnResetDevice(ByVal sender As Object, ByVal e As EventArgs)
        Dim D3DDev1 As Microsoft.WindowsMobile.DirectX.Direct3D.Device = CType(sender, Microsoft.WindowsMobile.DirectX.Direct3D.Device)
        D3DDev1.RenderState.CullMode = Microsoft.WindowsMobile.DirectX.Direct3D.Cull.None
    End Sub
    ''' <summary>
    ''' Draws a frame, then invalidates the form so another paint follows. This keeps a repaint loop
    ''' running alongside Timer1.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Render_Menu()
        Invalidate()
    End Sub
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Do Nothing. This prevents double buffering 
        ' which leads to a flicker/flash of the background color
    End Sub
    ''' <summary>
    ''' Builds the level terrain as a 480 x 320 bitmap and uploads it as the game background
    ''' texture. Render_Game later reads pixels from the same bitmap for collision: black is empty
    ''' space, and any pixel whose R, G and B are all nonzero is ground. Returns False if any step
    ''' throws.
    ''' </summary>
    Public Function CreateSurface_game() As Boolean
        Try
            Dim radius As Integer
            ' The bitmap is created once and reused. Each call paints the full background over it
            ' before drawing new holes.
            If (Me.IMG_Surface.Image Is Nothing) Then
                Me.IMG_Surface.Image = New Bitmap(DimW, 320)
            End If
            Dim g As Graphics = Graphics.FromImage(Me.IMG_Surface.Image)
            If cheese = False Then
                ' The background image is drawn 10 px down, leaving the top strip unpainted on the
                ' first call.
                g.DrawImage(My.Resources.back_moon, 0, 10)
            Else
                g.DrawImage(My.Resources.back_cheese, 0, 10)
            End If
            Randomize()
            Dim i As Integer
            ' Black circles along the top edge every 30 px, with radius 20 to 60. At i = 0 a
            ' circle spans x from -radius to +radius.
            For i = 0 To DimW Step 30
                radius = (20 + Rnd() * 40)
                g.FillEllipse(Brushes.Black, New Rectangle(i - radius, 0, radius * 2, radius * 2))
            Next
            ' A winding shaft of holes, one every 40 px down. Level 1 example: Par_dim_hole 65
            ' gives radius about 75 to 85, and par_move_hole 23 moves each hole by about -11 to
            ' +11 px from the last.
            Dim ix As Integer = (20 + Rnd() * 320)
            For i = 0 To 320 Step 40
                radius = (10 + Par_dim_hole + Rnd() * 10)
                ix = ix + (Rnd() * par_move_hole - (par_move_hole / 2))
                g.FillEllipse(Brushes.Black, New Rectangle(ix, i, radius * 2, radius * 2))
            Next
            'platform
            g.FillRectangle(Brushes.Gray, 0, 310, DimW, 20)
            g.Dispose()
            Dim imageStream As New MemoryStream()
            ' Pure green becomes the transparent color key when the texture is loaded.
            Dim transColor As Color = Color.FromArgb(0, 255, 0)
            ' The JPEG goes into a memory stream that is rewound before TextureLoader reads it.
            ' Collision uses the bitmap in IMG_Surface, not this compressed copy.
            Me.IMG_Surface.Image.Save(imageStream, ImageFormat.Jpeg)
            imageStream.Position = 0
            ' The previous level's game texture is released before it is replaced.
            If Not MRBackGame Is Nothing Then MRBackGame.Dispose()
            MRBackGame = Nothing
            MRBackGame = Microsoft.WindowsMobile.DirectX.Direct3D.TextureLoader.FromStream(MRDevice, imageStream, CType(imageStream.Length, Integer), DimW, DimH, 0, Microsoft.WindowsMobile.DirectX.Direct3D.Usage.None, Microsoft.WindowsMobile.DirectX.Direct3D.Format.Unknown, Microsoft.WindowsMobile.DirectX.Direct3D.Pool.Managed, Microsoft.WindowsMobile.DirectX.Direct3D.Filter.None, Microsoft.WindowsMobile.DirectX.Direct3D.Filter.None, transColor.ToArgb)
            imageStream = Nothing
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Draws one frame. It clears, draws the background, slides the menu buttons, draws the content
    ''' for MainScreen, ends the menu batch, and on the game screen runs Render_Game in its own
    ''' batch before presenting. Timer1, OnPaint and the input handlers all call it. Any exception
    ''' stops the timer, shows the error and shuts the application.
    ''' </summary>
    Public Sub Render_Menu()
        ' Renders scene.
        Try
            Dim i, xi, xGrd As Integer
            Dim cellText As String
            MRDevice.BeginScene()
            MRDevice.Clear(Microsoft.WindowsMobile.DirectX.Direct3D.ClearFlags.Target, Color.Black, 1.0F, 0)
            MRsprite.Begin(SpriteFlags.AlphaBlend)
            If MainScreen = 5 Then
                ' The terrain texture is drawn with its top at screen y 320, so the lower half of
                ' the screen shows it.
                MRsprite.Draw(MRBackGame, Vector3.Empty, New Vector3(0, 320, 0), Color.White.ToArgb)
            Else
                MRsprite.Draw(MRBackMenu, Vector3.Empty, New Vector3(0, 0, 0), Color.White.ToArgb)
            End If
            ' On the menu, buttons 0 to 3 move 15 px per frame toward x 95. From -205 or from 395
            ' they arrive after 20 frames.
            If MainScreen = 0 Or MainScreen = 1 Then
                For i = 0 To 3
                    If MRB(i).X < 95 Then MRB(i).X = MRB(i).X + 15
                    If MRB(i).X > 95 Then MRB(i).X = MRB(i).X - 15
                Next
                ' The trial notice shows only while unlicensed: days left when positive, an expiry
                ' message at zero.
                If (ck1() = False) Then
                    If Check_shareware() > 0 Then
                        d3dFont_Med.DrawText(MRsprite, "Shareware (" & Check_shareware() & " days left!)", New Rectangle(0, 100, DimW, 60), Microsoft.WindowsMobile.DirectX.Direct3D.DrawTextFormat.Center, Color.White)
                    ElseIf Check_shareware() = 0 Then
                        d3dFont_Med.DrawText(MRsprite, "Shareware version expired!!!", New Rectangle(0, 100, DimW, 60), Microsoft.WindowsMobile.DirectX.Direct3D.DrawTextFormat.Center, Color.White)
                    End If
                End If

            Else
                ' Away from the menu, even buttons slide left by 45 px per frame until past -305
                ' and odd buttons slide right until past 495, clearing the screen.
                For i = 0 To 3
                    If i Mod 2 = 0 Then
                        If MRB(i).X > -305 Then MRB(i).X = MRB(i).X - 45
                    Else
                        If MRB(i).X < 495 Then MRB(i).X = MRB(i).X + 45
                    End If
                Next
            End If

            Select Case MainScreen
                Case 2
                    d3dFont_Med.DrawText(MRsprite, "SCORES", New Rectangle(0, 150, DimW, 60), Microsoft.WindowsMobile.DirectX.Direct3D.DrawTextFormat.Center, Color.White)
                    ' Shows at most ten rows. With an empty list the count is -1 and no row is
                    ' drawn.
                    Dim conta_util As Integer = LSCore.Items.Count - 1
                    If conta_util > 9 Then conta_util = 9
                    For i = 0 To conta_util
                        ' The three columns go at x 75, 200 and 300, with rows 30 px apart from y
                        ' 250.
                        cellText = LSCore.Items(i).SubItems(0).Text
                        d3dFont_Med.DrawText(MRsprite, cellText, 75, 250 + i * 30, Color.White)
                        cellText = LSCore.Items(i).SubItems(1).Text
                        d3dFont_Med.DrawText(MRsprite, "Lv. :" & cellText, 200, 250 + i * 30, Color.White)
                        cellText = LSCore.Items(i).SubItems(2).Text
                        d3dFont_Med.DrawText(MRsprite, cellText, 300, 250 + i * 30, Color.White)
                    Next
                    MRsprite.Draw(MRB(5).TextureX, Vector3.Empty, New Vector3(MRB(5).X, MRB(5).y, 0), Color.White.ToArgb)
                Case 3
                    d3dFont_Med.DrawText(MRsprite, "Select your country ", New Rectangle(0, 150, DimW, 60), Microsoft.WindowsMobile.DirectX.Direct3D.DrawTextFormat.Center, Color.White)
                    ' A 13 x 13 grid, 35 px per column and 30 px per row from (20, 200). The
                    ' chosen flag's cell is skipped because that flag is drawn separately below.
                    i = 0
                    For xi = 0 To 12
                        For xGrd = 0 To 12
                            If (i <> Bandiera) Then Draw_Flag(MRsprite, xGrd * 35 + 20, 200 + xi * 30, i)
                            i = i + 1
                        Next
                    Next
                    ' The chosen flag moves 10 px per frame toward (400 to 405, 160). A flag
                    ' picked at cell (55, 230) arrives after 35 frames across and 7 frames up.
                    If BandieraX < 400 Then BandieraX = BandieraX + 10
                    If BandieraX > 405 Then BandieraX = BandieraX - 10
                    If BandieraY > 160 Then BandieraY = BandieraY - 10
                    Draw_Flag(MRsprite, BandieraX, BandieraY, Bandiera)
                    MRsprite.Draw(MRB(5).TextureX, Vector3.Empty, New Vector3(MRB(5).X, MRB(5).y, 0), Color.White.ToArgb)
                Case 4
                    d3dFont_BIG.DrawText(MRsprite, "License", New Rectangle(0, 150, DimW, 60), Microsoft.WindowsMobile.DirectX.Direct3D.DrawTextFormat.Center, Color.White)
                    d3dFont_BIG.DrawText(MRsprite, STR_License, New Rectangle(0, 190, DimW, 60), Microsoft.WindowsMobile.DirectX.Direct3D.DrawTextFormat.Center, Color.White)

                    ' Keypad of 4 rows by 6 columns. Keys 0 to 9 show digits and keys 10 to 23
                    ' show A to N. License_manage rebuilds the same labels and rectangles to
                    ' hit-test them.
                    Dim letter As String
                    Dim ix As Integer = 0
                    For xi = 0 To 3
                        For xGrd = 0 To 5
                            If ix < 10 Then
                                letter = ix
                            Else
                                letter = Chr(ix + 65 - 10)
                            End If
                            MRsprite.Draw(ButEmpty, Vector3.Empty, New Vector3(50 + xGrd * 65, 270 + xi * 60, 0), Color.White.ToArgb)
                            d3dFont_BIG.DrawText(MRsprite, letter, New Rectangle(50 + xGrd * 65, 270 + xi * 60, 55, 55), Microsoft.WindowsMobile.DirectX.Direct3D.DrawTextFormat.Center, Color.Black)
                            ix = ix + 1
                        Next
                    Next
                    ' The delete key is at (50, 520) and OK is at (320, 520). License_manage tests
                    ' these same rectangles.
                    MRsprite.Draw(ButCanc, Vector3.Empty, New Vector3(50, 520, 0), Color.White.ToArgb)
                    MRsprite.Draw(ButOK, Vector3.Empty, New Vector3(320, 520, 0), Color.White.ToArgb)
                    d3dFont_BIG.DrawText(MRsprite, "OK", New Rectangle(320, 520, 116, 55), Microsoft.WindowsMobile.DirectX.Direct3D.DrawTextFormat.Center, Color.Black)
                    MRsprite.Draw(MRB(5).TextureX, Vector3.Empty, New Vector3(MRB(5).X, MRB(5).y, 0), Color.White.ToArgb)

            End Select
            ' Visible buttons 0 to 4 are drawn on every screen except the game. On sub-screens
            ' they are mid-slide or already off-screen.
            If MainScreen < 5 Then
                For i = 0 To 4
                    If MRB(i).visible = True Then MRsprite.Draw(MRB(i).TextureX, Vector3.Empty, New Vector3(MRB(i).X, MRB(i).y, 0), Color.White.ToArgb)
                Next
                ' The chosen flag rides on the country button, 210 px right and 36 px down, and
                ' moves with it.
                Draw_Flag(MRsprite, MRB(2).X + 210, MRB(2).y + 36, Bandiera)
            End If
            ' The menu batch must end before the lander batch begins, because both sprites draw
            ' into the same scene.
            MRsprite.End()
            If MainScreen = 5 Then
                MRSPrite_lander.Begin(SpriteFlags.AlphaBlend)
                Render_Game(MRSPrite_lander)
                MRSPrite_lander.End()
            End If

            MRDevice.EndScene()
            MRDevice.Present()

        Catch ex As Exception
            Timer1.Enabled = False
            MsgBox("Error " & ex.Message)

            Close_Directx()
        End Try

    End Sub

    ''' <summary>
    ''' Advances and draws one game frame. With vinto and Perso both 0 it runs the intro or the
    ''' flight step and draws the lander. Perso above 0 plays the crash and handles lives. vinto
    ''' above 0 plays the landing and scores it. The HUD is drawn in every case.
    ''' </summary>
    Sub Render_Game(ByRef MRSpr As Direct3D.Sprite)

        ' The terrain bitmap built by CreateSurface_game. Both collision tests read from it.
        Dim im1 As Bitmap = CType(Me.IMG_Surface.Image, Bitmap)
        'Check if is landing in ground 
        If GameStatus = 2 And vinto = 0 Then time2 = Now
        If vinto = 0 Then
            If Perso = 0 Then
                If GameStatus = 1 Then
                    Dim ShowText As Boolean = False
                    ' Blink pattern from 50 down: hidden for the first 10 frames, steady for 19,
                    ' then shown on even frames only.
                    If GameStatus_counter > 20 And GameStatus_counter < 40 Then ShowText = True
                    If GameStatus_counter < 20 And (GameStatus_counter Mod 2) = 0 Then ShowText = True
                    If ShowText = True Then

                        d3dFont_BIG.DrawText(MRSpr, "Preparing for landing ", New Rectangle(0, 250, DimW, 60), Microsoft.WindowsMobile.DirectX.Direct3D.DrawTextFormat.Center, Color.White)
                        d3dFont_BIG.DrawText(MRSpr, "Level " & levelX, New Rectangle(0, 350, DimW, 60), Microsoft.WindowsMobile.DirectX.Direct3D.DrawTextFormat.Center, Color.White)

                    End If
                    GameStatus_counter = GameStatus_counter - 1
                    ' After the countdown, flight begins and the clock restarts from zero.
                    If GameStatus_counter <= 0 Then
                        time1 = Now
                        time2 = time1
                        GameStatus = 2
                    End If
                ElseIf GameStatus = 2 Then
                    ' Fall per frame is gravity minus thrust, plus ACCEL \ 20, plus a random 0 to
                    ' 2. Example: Gravita 4, thrust 1, ACCEL 40 gives 3 + 2 + 0..2 px. A negative
                    ' difference makes the lander climb.
                    yLan = yLan + (Gravita - thrust) + Int(ACCEL / 20) + (Rnd() * 2)
                    ' While thrust at least matches gravity, ACCEL resets. Otherwise it grows by 1
                    ' per frame, so 40 falling frames add 2 px to each frame's drop.
                    If Gravita - thrust <= 0 Then
                        ACCEL = 0
                    Else
                        ACCEL = ACCEL + 1
                    End If

                    ' y is kept within 50 to 584 and x within 0 to 400. At x 400 the right sample
                    ' at +SprW stays inside the 480 px bitmap.
                    If yLan > 584 Then yLan = 584
                    If yLan < 50 Then yLan = 50
                    xLan = xLan + lateral
                    If xLan < 0 Then xLan = 0
                    If xLan > 400 Then xLan = 400

                    ' Every Parametro_fly frames, thrust drops by 1, fuel drops by 2 if thrust is
                    ' still above 0, and lateral moves 1 toward 0. At level 1 (every 14 frames),
                    ' thrust 6 fades to 0 in 84 frames.
                    decayCounter = decayCounter + 1
                    If decayCounter = Parametro_fly Then
                        thrust = thrust - 1
                        If thrust > 0 Then Petrol = Petrol - 2
                        decayCounter = 0
                        If lateral > 0 Then lateral = lateral - 1
                        If lateral < 0 Then lateral = lateral + 1
                    End If
                    If thrust <= 0 Then thrust = 0

                    If yLan > 265 Then
                        ' Screen y becomes a terrain bitmap row by subtracting 265. Rows outside 1
                        ' to 319 are not tested.
                        Dim yGrd As Integer = yLan - 265
                        Try
                            If yGrd < 320 And yGrd > 0 Then
                                Dim COL_1, COL_2 As Color
                                ' Two samples, the left foot at xLan + 4 and the right at xLan +
                                ' SprW. Ground under either one counts as contact.
                                COL_1 = im1.GetPixel(xLan + 4, yGrd)
                                COL_2 = im1.GetPixel(xLan + SprW, yGrd)
                                Dim PRoblema As Boolean = False
                                If COL_1.R <> 0 And COL_1.G <> 0 And COL_1.B <> 0 Then PRoblema = True
                                If COL_2.R <> 0 And COL_2.G <> 0 And COL_2.B <> 0 Then PRoblema = True
                                If PRoblema = True Then
                                    ' Contact below y 572 is on the platform. Net pull 2 or less
                                    ' lands. Net pull 3 or 4 lands only with ACCEL under 10.
                                    ' Anything else crashes. Example: Gravita 5, thrust 2, ACCEL 5
                                    ' lands; with ACCEL 12 it crashes.
                                    If yLan > 572 Then
                                        If Gravita - thrust > 2 Then
                                            If ACCEL < 10 And Gravita - thrust <= 4 Then
                                                vinto = 50
                                            Else
                                                Perso = 50
                                            End If
                                        Else
                                            vinto = 50
                                        End If
                                    Else
                                        Perso = 50
                                    End If

                                End If
                            End If

                        Catch ex As Exception
                            ' Any failure reading the bitmap stops the timer and shuts the
                            ' application.
                            Timer1.Enabled = False
                            MsgBox(ex.Message)
                            Close_Directx()
                        End Try
                    End If
                End If

                ' Cell 0 when idle, a random flame cell 3 to 5 under thrust, cell 1 when moving
                ' left, cell 2 when moving right. This also draws the lander during the intro.
                If lateral = 0 Then
                    If thrust = 0 Then
                        MRSpr.Draw(MRLander, Get_Lander_Sprite(0), Vector3.Empty, New Vector3(xLan, yLan, 0), Color.White.ToArgb)
                    Else
                        Dim fiamma As Integer = 3 + (Rnd() * 2)
                        MRSpr.Draw(MRLander, Get_Lander_Sprite(fiamma), Vector3.Empty, New Vector3(xLan, yLan, 0), Color.White.ToArgb)

                    End If
                ElseIf lateral < 0 Then
                    MRSpr.Draw(MRLander, Get_Lander_Sprite(1), Vector3.Empty, New Vector3(xLan, yLan, 0), Color.White.ToArgb)
                ElseIf lateral > 0 Then
                    MRSpr.Draw(MRLander, Get_Lander_Sprite(2), Vector3.Empty, New Vector3(xLan, yLan, 0), Color.White.ToArgb)
                End If

            Else
                ' Each flag is 1 when ground lies under that foot.
                Dim PRoblema1, PRoblema2 As Integer
                PRoblema1 = 0
                PRoblema2 = 0
                Dim yGrd As Integer = yLan - 265

                If yGrd < 320 And yGrd > 0 Then
                    Dim COL_1, COL_2 As Color
                    COL_1 = im1.GetPixel(xLan + 4, yGrd)
                    COL_2 = im1.GetPixel(xLan + 76, yGrd)
                    If COL_1.R <> 0 And COL_1.G <> 0 And COL_1.B <> 0 Then PRoblema1 = 1
                    If COL_2.R <> 0 And COL_2.G <> 0 And COL_2.B <> 0 Then PRoblema2 = 1

                End If

                ' Unless both feet rest on ground, the wreck drops 2 px and moves 2 px toward each
                ' foot that has nothing under it, kept within 0 to 400 so that the sample at
                ' xLan + 76 stays inside the 480 px bitmap.
                If PRoblema1 <> 1 Or PRoblema2 <> 1 Then
                    If yLan < 490 Then yLan = yLan + 2
                    If PRoblema1 = 0 Then xLan = xLan - 2
                    If PRoblema2 = 0 Then xLan = xLan + 2
                    If xLan < 0 Then xLan = 0
                    If xLan > 400 Then xLan = 400
                End If
                ' Perso falls by 1 per frame from 50 to 10. Cells 6, 7, 8 and 9 each show for
                ' about 10 frames, then the else branch runs.
                If Perso > 10 Then Perso = Perso - 1
                If Perso > 40 Then
                    MRSpr.Draw(MRLander, Get_Lander_Sprite(6), Vector3.Empty, New Vector3(xLan, yLan, 0), Color.White.ToArgb)

                ElseIf Perso > 30 Then
                    MRSpr.Draw(MRLander, Get_Lander_Sprite(7), Vector3.Empty, New Vector3(xLan, yLan, 0), Color.White.ToArgb)

                ElseIf Perso > 20 Then
                    MRSpr.Draw(MRLander, Get_Lander_Sprite(8), Vector3.Empty, New Vector3(xLan, yLan, 0), Color.White.ToArgb)

                ElseIf Perso > 10 Then
                    MRSpr.Draw(MRLander, Get_Lander_Sprite(9), Vector3.Empty, New Vector3(xLan, yLan, 0), Color.White.ToArgb)

                Else
                    ' The life is taken only while GameStatus is still 2. The branch then sets 3
                    ' or 4, so later frames do not take another.
                    If GameStatus = 2 Then lives = lives - 1
                    ' With lives left, status 3 waits for a key or tap. Start_Level(False) then
                    ' restarts on the same terrain.
                    If lives > 0 Then
                        GameStatus = 3
                        d3dFont_BIG.DrawText(MRSpr, "Life Lost...", New Rectangle(0, 250, DimW, 60), Microsoft.WindowsMobile.DirectX.Direct3D.DrawTextFormat.Center, Color.White)
                        d3dFont_Med.DrawText(MRSpr, "Press a button to continue...", New Rectangle(0, 350, DimW, 60), Microsoft.WindowsMobile.DirectX.Direct3D.DrawTextFormat.Center, Color.White)
                    Else
                        GameStatus = 4
                        ' Perso is exactly 10 only on the first game-over frame. Dropping it to 9
                        ' means the scores are reloaded, updated and saved just once.
                        If Perso = 10 Then
                            ' for safe cycle
                            MRSCores.Load_Score(LSCore)
                            If Punti > 0 Then MRSCores.ADDCheckScore(Punti, levelX, LSCore)
                            MRSCores.Save_Score(LSCore)
                            Perso = Perso - 1
                        End If
                        d3dFont_BIG.DrawText(MRSpr, "GAME OVER", New Rectangle(0, 300, DimW, 80), Microsoft.WindowsMobile.DirectX.Direct3D.DrawTextFormat.Center, Color.White)
                        ' Timer1 stops, so only paint requests draw further frames.
                        Timer1.Enabled = False

                    End If
                End If
            End If
        Else
            If yLan < 490 Then yLan = yLan + 2
            ' vinto falls by 1 per frame from 50 to 10. Winpoint is cleared at 39 and computed
            ' once at 38.
            If vinto > 10 Then vinto = vinto - 1
            If vinto = 39 Then Winpoint = 0
            If vinto = 38 Then
                ' 3000 points minus 100 per second of flight. Example: 12 s gives 1800 and an
                ' extra life because it is above 1500. At 30 s or more it is 0 or less and nothing
                ' is added.
                Winpoint = 3000 - (DateDiff(DateInterval.Second, time1, time2) * 100)
                If Winpoint > 1500 Then lives = lives + 1
                If Winpoint > 0 Then Punti = Punti + Winpoint

            End If
            ' Landing sequence: cells 10 and 11, then 12 (or 14 on the cheese level), then 13 (or
            ' 15) with the flag planted at xLan + 62, yLan + 5.
            If vinto > 40 Then
                MRSpr.Draw(MRLander, Get_Lander_Sprite(10), Vector3.Empty, New Vector3(xLan, yLan, 0), Color.White.ToArgb)

            ElseIf vinto > 30 Then
                MRSpr.Draw(MRLander, Get_Lander_Sprite(11), Vector3.Empty, New Vector3(xLan, yLan, 0), Color.White.ToArgb)

            ElseIf vinto > 20 Then
                If cheese = False Then
                    MRSpr.Draw(MRLander, Get_Lander_Sprite(12), Vector3.Empty, New Vector3(xLan, yLan, 0), Color.White.ToArgb)
                Else
                    MRSpr.Draw(MRLander, Get_Lander_Sprite(14), Vector3.Empty, New Vector3(xLan, yLan, 0), Color.White.ToArgb)
                End If
            ElseIf vinto > 10 Then
                Draw_Flag(MRSpr, xLan + 62, yLan + 5, Bandiera)
                If cheese = False Then
                    MRSpr.Draw(MRLander, Get_Lander_Sprite(13), Vector3.Empty, New Vector3(xLan, yLan, 0), Color.White.ToArgb)
                Else
                    MRSpr.Draw(MRLander, Get_Lander_Sprite(15), Vector3.Empty, New Vector3(xLan, yLan, 0), Color.White.ToArgb)
                End If
            Else
                If cheese = False Then
                    MRSpr.Draw(MRLander, Get_Lander_Sprite(13), Vector3.Empty, New Vector3(xLan, yLan, 0), Color.White.ToArgb)
                Else
                    MRSpr.Draw(MRLander, Get_Lander_Sprite(15), Vector3.Empty, New Vector3(xLan, yLan, 0), Color.White.ToArgb)
                End If
                ' Status 5 waits for a key or tap, and NewLevel then runs. The result text repeats
                ' on each later frame.
                GameStatus = 5
                d3dFont_BIG.DrawText(MRSpr, "Good Landing", New Rectangle(0, 280, DimW, 80), Microsoft.WindowsMobile.DirectX.Direct3D.DrawTextFormat.Center, Color.White)
                Draw_Flag(MRSpr, xLan + 62, yLan + 5, Bandiera)
                If Winpoint > 0 Then
                    d3dFont_BIG.DrawText(MRSpr, "You win +" & Winpoint, New Rectangle(0, 340, DimW, 80), Microsoft.WindowsMobile.DirectX.Direct3D.DrawTextFormat.Center, Color.White)
                    If Winpoint > 1500 Then d3dFont_BIG.DrawText(MRSpr, "You win 1 life", New Rectangle(0, 390, DimW, 80), Microsoft.WindowsMobile.DirectX.Direct3D.DrawTextFormat.Center, Color.White)
                End If
                Timer1.Enabled = False

            End If
        End If

        ' The HUD shows fuel, elapsed seconds, score and lives at the top of every game frame.
        d3dFont_Med.DrawText(MRSpr, "Petrol:" & Petrol, New Rectangle(0, 0, DimW, 40), Microsoft.WindowsMobile.DirectX.Direct3D.DrawTextFormat.Left, Color.White)
        d3dFont_Med.DrawText(MRSpr, "Time:" & DateDiff(DateInterval.Second, time1, time2), New Rectangle(200, 0, 480, 40), Microsoft.WindowsMobile.DirectX.Direct3D.DrawTextFormat.Left, Color.White)
        d3dFont_Med.DrawText(MRSpr, "Score:" & Punti, New Rectangle(0, 30, DimW, 40), Microsoft.WindowsMobile.DirectX.Direct3D.DrawTextFormat.Left, Color.White)
        d3dFont_Med.DrawText(MRSpr, "Lives:" & lives, New Rectangle(200, 30, 480, 40), Microsoft.WindowsMobile.DirectX.Direct3D.DrawTextFormat.Left, Color.White)
    End Sub
    ''' <summary>
    ''' Maps a cell index to its rectangle in the 4-column lander sheet. Example: 6 gives row 1,
    ''' column 2, which is (128, 64, 64, 64).
    ''' </summary>
    Function Get_Lander_Sprite(ByVal num1 As Integer) As Rectangle
        Dim yq As Integer = Int(num1 / 4)
        Dim xq As Integer = num1 Mod 4
        Return New Rectangle(xq * SprW, yq * SprH, SprW, SprH)
    End Function
    ''' <summary>
    ''' Cuts a flag from the 12-column sheet of 32 x 17 cells, skipping a 1 px border to leave 31 x
    ''' 16. Example: flag 58 is column 10, row 4, so its source is at (321, 69).
    ''' </summary>
    Sub Draw_Flag(ByVal Sprx As Sprite, ByVal x1 As Integer, ByVal y1 As Integer, ByVal flagnum As Integer)
        Dim ImgRect As Rectangle
        Dim xq As Integer = flagnum Mod 12
        Dim yq As Integer = Int(flagnum / 12)
        ImgRect = New Rectangle(xq * 32 + 1, yq * 17 + 1, 31, 16)
        Sprx.Draw(MRFlags, ImgRect, Vector3.Empty, New Vector3(x1, y1, 0), Color.White.ToArgb)
    End Sub


    '-------------------------------- GAME SUB------------------------
    Sub Start_Game()
        ' A new game starts at level 1 with 3 lives and no score, on freshly built terrain.
        levelX = 1
        lives = 3
        Punti = 0
        Start_Level(True)
    End Sub
    ''' <summary>
    ''' Moves to the next level and builds new terrain. This raises difficulty through Start_Level.
    ''' </summary>
    Sub NewLevel()
        levelX = levelX + 1
        Start_Level(True)
    End Sub
    ''' <summary>
    ''' Resets the lander and sets difficulty from levelX. newx False keeps the current terrain,
    ''' which is used after a lost life. Level 1 example: Gravita 3 to 6, Parametro_fly 14, ParMAX
    ''' Gravita + 2. At level 10: Gravita 6 to 9, Parametro_fly 5, holes of radius 74 to 84 with
    ''' drift up to 50.
    ''' </summary>
    Sub Start_Level(ByVal newx As Boolean)
        ' Start x is 10 to 410. The first flight frame clamps it to 400.
        xLan = 10 + Rnd() * 400
        yLan = 50 'ystart
        Gravita = (3 + (Rnd() * 3) + Int(levelX / 3))
        Parametro_fly = 15 - levelX
        If Parametro_fly < 4 Then Parametro_fly = 4
        ParMAX = Gravita + (levelX / 3) + 2
        Par_dim_hole = 70 - (levelX * 5)
        If Par_dim_hole < 64 Then Par_dim_hole = 64
        par_move_hole = 20 + (levelX * 3)
        If par_move_hole > 60 Then par_move_hole = 60
        lateral = 0
        Perso = 0
        vinto = 0
        decayCounter = 0
        thrust = 0
        ACCEL = 0
        ' Fuel is refilled to 100 at each level start and after each lost life.
        Petrol = 100
        If Petrol < 30 Then Petrol = 30
        Randomize()
        cheese = False
        If levelX = 10 Then cheese = True
        ' Every start goes through the 50-frame intro before flight.
        GameStatus = 1
        GameStatus_counter = 50
        If newx = True Then
            ' If the terrain cannot be built, the timer stops and the application closes.
            If Not CreateSurface_game() Then
                Timer1.Enabled = False

                Close_Directx()
                Exit Sub
            End If
        End If
        Timer1.Enabled = True
        Timer1.Interval = 1
        ' Both clock marks start equal, so elapsed time reads 0 until flight begins.
        time1 = Now
        time2 = Now
    End Sub

    ''' <summary>
    ''' Each tick draws one frame, whatever screen is shown.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        Render_Menu()
    End Sub
    ''' <summary>
    ''' Any key first continues from a waiting status. Start_Level and NewLevel set
    ''' GameStatus_counter to 50, so the same key press then stops at the counter check instead of
    ''' steering. Left and Right change lateral by 2 within -8 to 8 and cost 1 fuel each. Down adds
    ''' 2 thrust up to ParMAX; that fuel is charged in Render_Game.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal keyg As KeyEventArgs)
        'Gestisce i tasti e le pressioni direzionali
        If GameStatus = 3 Then
            Start_Level(False)
        End If
        If GameStatus = 4 Then
            MainScreen = 0
            Timer1.Enabled = True
            Render_Menu()
        End If
        If GameStatus = 5 Then
            NewLevel()
        End If
        If GameStatus_counter > 0 Then Exit Sub
        If Perso <> 0 Then Exit Sub
        If vinto <> 0 Then Exit Sub
        If Petrol <= 0 Then Exit Sub
        If keyg.KeyData = Keys.Right Then
            lateral = lateral + 2
            Petrol = Petrol - 1
            If lateral > 8 Then lateral = 8
        End If
        If keyg.KeyData = Keys.Left Then
            lateral = lateral - 2
            Petrol = Petrol - 1
            If lateral < -8 Then lateral = -8
        End If
        If keyg.KeyData = Keys.Down Then
            thrust = thrust + 2
            If thrust > ParMAX Then thrust = ParMAX
        End If
    End Sub
    ''' <summary>
    ''' Draws a frame first, then hit-tests the tap against the screen in MainScreen. Menu buttons
    ''' are tested at their current, possibly mid-slide, positions.
    ''' </summary>
    Private Sub MoonLanding_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Dim i As Integer
        Dim XO As Integer = e.X
        Dim YO As Integer = e.Y
        Render_Menu()
        If MainScreen = 0 Or MainScreen = 1 Then
            For i = 0 To 4
                If (MR_CheckRect(XO, YO, MRB(i).X, MRB(i).y, MRB(i).X + MRB(i).width, MRB(i).y + MRB(i).Height) = True) Then
                    Select Case i
                        '0- NEW
                        '1- Scores
                        '2- Country
                        '3- Licences
                        '4- Exit

                        Case 0
                            ' When the trial has expired, New Game opens the license screen
                            ' instead.
                            If Check_shareware() = 0 Then
                                MainScreen = 4
                                Render_Menu()
                                Exit Sub
                            End If
                            MainScreen = 5
                            Start_Game()
                            Exit Sub
                        Case 1
                            MainScreen = 2
                            Render_Menu()
                            Exit Sub
                        Case 2
                            MainScreen = 3
                            Render_Menu()
                            Exit Sub
                        Case 3
                            MainScreen = 4
                            Render_Menu()
                            Exit Sub
                        Case 4
                            ' Exit releases everything and ends the application.
                            Close_Directx()
                            Exit Sub
                    End Select
                End If
            Next
        End If
        Select Case MainScreen
            Case 2
                ' Return calls ResetButtons, which sets MainScreen to 0 and puts the buttons back
                ' off-screen so they slide in again.
                If (MR_CheckRect(XO, YO, MRB(5).X, MRB(5).y, MRB(5).X + MRB(5).width, MRB(5).y + MRB(5).Height) = True) Then
                    ResetButtons()
                    Render_Menu()
                    Exit Sub
                End If
            Case 3
                Dim counflag As Integer = 0
                Dim picked As Boolean = False
                For xi = 0 To 12
                    For xGrd = 0 To 12
                        ' Each flag cell is hit tested as 32 x 20 px, matching the grid drawn in
                        ' Render_Menu; cells past flag 155 hold no flag.
                        If counflag <= 155 And MR_CheckRect(XO, YO, xGrd * 35 + 20, 200 + xi * 30, xGrd * 35 + 52, 220 + xi * 30) Then
                            ' The flag then moves from its grid cell to its display spot, as
                            ' Render_Menu animates it.
                            Bandiera = counflag
                            picked = True
                            BandieraX = xGrd * 35 + 20
                            BandieraY = 200 + xi * 30
                            Render_Menu()
                        End If
                        counflag = counflag + 1
                    Next
                Next
                ' Return also saves the flag choice with the license to the settings file.
                If (MR_CheckRect(XO, YO, MRB(5).X, MRB(5).y, MRB(5).X + MRB(5).width, MRB(5).y + MRB(5).Height) = True) Then
                    ResetButtons()
                    SaveSettings()
                    Render_Menu()
                    Exit Sub
                End If
                ' Previous and next areas step through flags 0 to 155, wrapping at both ends; they
                ' lie over the grid, so a tap that picked a flag does not step.
                If Not picked And MR_CheckRect(XO, YO, 90, 260, 140, 310) Then
                    Bandiera = Bandiera - 1
                    If Bandiera < 0 Then Bandiera = 155
                    Render_Menu()
                    Exit Sub
                End If
                If Not picked And MR_CheckRect(XO, YO, 340, 260, 390, 310) Then
                    Bandiera = Bandiera + 1
                    If Bandiera > 155 Then Bandiera = 0
                    Render_Menu()
                    Exit Sub
                End If
            Case 4
                ' Any tap that is not Return goes to the keypad handler.
                If (MR_CheckRect(XO, YO, MRB(5).X, MRB(5).y, MRB(5).X + MRB(5).width, MRB(5).y + MRB(5).Height) = True) Then
                    ResetButtons()
                    SaveSettings()
                    Render_Menu()
                    Exit Sub
                End If
                License_manage(XO, YO)
            Case 5

                ' During the game, a tap does the same as a key for the waiting statuses 3, 4 and
                ' 5.
                If GameStatus = 3 Then
                    Start_Level(False)
                End If
                If GameStatus = 4 Then
                    MainScreen = 0
                    Timer1.Enabled = True
                    Render_Menu()
                End If
                If GameStatus = 5 Then
                    NewLevel()
                End If

        End Select

    End Sub

    ''' <summary>
    ''' True when (x1, y1) is inside the rectangle from (xa, ya) to (xb, yb), edges included.
    ''' Example: x 395 is inside 95 to 395.
    ''' </summary>
    Function MR_CheckRect(ByVal x1 As Integer, ByVal y1 As Integer, ByVal xa As Integer, ByVal ya As Integer, ByVal xb As Integer, ByVal yb As Integer) As Boolean
        'Fxn to make simple use to check if mouse is on rect
        If x1 >= xa And x1 <= xb Then
            If y1 >= ya And y1 <= yb Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Applies one tap to the license keypad: a key appends its label, delete drops the last
    ''' character, and OK saves and returns to the menu. Otherwise the text is cut to at most 14
    ''' characters and a frame is drawn.
    ''' </summary>
    Sub License_manage(ByVal XO As Integer, ByVal YO As Integer)
        'Check button and update license var
        Dim letter As String
        Dim ix As Integer = 0
        For xi = 0 To 3
            For xGrd = 0 To 5
                If ix < 10 Then
                    letter = ix
                Else
                    letter = Chr(ix + 65 - 10)
                End If
                If MR_CheckRect(XO, YO, (50 + xGrd * 65), 270 + xi * 60, 50 + xGrd * 65 + 55, 270 + xi * 60 + 55) = True Then
                    STR_License = STR_License & letter
                End If
                ix = ix + 1
            Next
        Next
        'check del
        If (MR_CheckRect(XO, YO, 50, 520, 105, 575) = True) Then
            ' Delete does nothing on empty text.
            If STR_License <> "" Then
                STR_License = STR_License.Remove((STR_License.Length - 1), 1)
            End If
        End If
        'check ok
        If (MR_CheckRect(XO, YO, 320, 520, 436, 575) = True) Then
            SaveSettings()
            ResetButtons()
            Render_Menu()
            Exit Sub
        End If
        If STR_License <> "" Then
            ' Keeps the first 14 characters and drops the rest.
            If STR_License.Length > 14 Then STR_License = STR_License.Remove(14, (STR_License.Length - 14))
        End If
        Render_Menu()
    End Sub

    ''' <summary>
    ''' Returns -1 when licensed. Otherwise it stores today's date under the registry value on first
    ''' use and returns 1 minus the days since then, never below 0. On the first day it returns 1;
    ''' from the next day on it returns 0, which the menu treats as expired.
    ''' </summary>
    Function Check_shareware() As Integer
        'Fxn to check DAte 
        If ck1() = True Then Return -1 'registered
        Dim dataold, dattoday As Date
        Dim rkseyx As RegistryKey = Nothing
        Dim content_key As String = "Software\\Microsoft"

        rkseyx = Registry.LocalMachine.CreateSubKey(content_key)
        If (rkseyx.GetValue("MRWMLand") Is Nothing) Then rkseyx.SetValue("MRWMLand", Date.Today)
        dataold = CDate(rkseyx.GetValue("MRWMLand"))
        dattoday = Today()
        Dim retp As Integer
        retp = DateDiff(DateInterval.Day, dataold, dattoday)
        retp = 1 - retp
        If retp < 0 Then retp = 0
        Return retp
    End Function
    ''' <summary>
    ''' True only when the entered license text equals the fixed key held in this method.
    ''' </summary>
    Function ck1() As Boolean
        'Function to check if is registered
        If STR_License = "A1G895632B2" Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Reads Key|Value lines from the settings file beside the executable. Missing lines and a
    ''' missing file leave the defaults: an empty license and flag 58. Unknown keys are ignored.
    ''' </summary>
    Sub LoadSettings()
        'Carica le impostazioni 
        Dim app_path As String
        Dim Spath As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
        app_path = Spath & "\MRmlSettings"
        STR_License = ""
        Bandiera = 58
        If Not System.IO.File.Exists(app_path) Then
            Exit Sub
        End If
        Dim objReader As New IO.StreamReader(app_path)
        Dim INRIGA As String
        Do While Not objReader.EndOfStream
            INRIGA = objReader.ReadLine()
            Dim DATAROW As String() = INRIGA.Split("|"c)
            If DATAROW(0) = "License" Then STR_License = DATAROW(1)
            If DATAROW(0) = "Flag" Then Bandiera = CInt(DATAROW(1))

        Loop
        objReader.Close()
    End Sub
    ''' <summary>
    ''' Replaces the settings file with the two lines LoadSettings reads back: the license text and
    ''' the flag index.
    ''' </summary>
    Sub SaveSettings()
        'Salva le impostazioni 
        Dim app_path As String
        Dim Spath As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
        app_path = Spath & "\MRmlSettings"
        If System.IO.File.Exists(app_path) Then System.IO.File.Delete(app_path)
        Dim objWriter As New IO.StreamWriter(app_path)
        objWriter.WriteLine("License|" & STR_License)
        objWriter.WriteLine("Flag|" & Bandiera)
        objWriter.Close()
    End Sub
End Class
