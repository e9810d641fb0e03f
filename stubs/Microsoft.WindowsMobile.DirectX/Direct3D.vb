' Stand-in for Direct3D Mobile (Microsoft.WindowsMobile.DirectX), a renderer and a device that can't
' be had here. It holds only the members that MoonLanding calls: the device keeps a back buffer bitmap
' the size of its control's client area, sprites and fonts draw on it with System.Drawing, and Present
' paints it on the control. No 3D, no blending maths.

Public Structure Vector3
    Public X, Y, Z As Single
    Public Shared ReadOnly Empty As Vector3

    Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        Me.X = x
        Me.Y = y
        Me.Z = z
    End Sub
End Structure

Namespace Direct3D

    Public Enum DeviceType
        [Default]
    End Enum

    Public Enum CreateFlags
        None
    End Enum

    Public Enum SwapEffect
        Discard
    End Enum

    Public Enum DepthFormat
        D16
    End Enum

    Public Enum Blend
        SourceAlpha
        InverseSourceAlpha
    End Enum

    Public Enum Cull
        None
    End Enum

    Public Enum ClearFlags
        Target
    End Enum

    Public Enum SpriteFlags
        AlphaBlend
    End Enum

    Public Enum DrawTextFormat
        Left
        Center
    End Enum

    Public Enum Usage
        None
    End Enum

    Public Enum Format
        Unknown
    End Enum

    Public Enum Pool
        Managed
        VideoMemory
        SystemMemory
    End Enum

    Public Enum Filter
        None
    End Enum

    Public Class PresentParameters
        Public Windowed As Boolean
        Public SwapEffect As SwapEffect
        Public EnableAutoDepthStencil As Boolean
        Public AutoDepthStencilFormat As DepthFormat
    End Class

    Public Class RenderState
        Public SourceBlend, DestinationBlend As Blend
        Public AlphaBlendEnable As Boolean
        Public CullMode As Cull
    End Class

    Public Class SurfaceCaps
        ' Nothing lies in video memory here.
        Public ReadOnly SupportsVidVertexBuffer As Boolean = False
    End Class

    Public Class Caps
        Public ReadOnly SurfaceCaps As New SurfaceCaps
    End Class

    Public Class VertexBuffer
    End Class

    Public Class Device
        Implements IDisposable

        Public ReadOnly RenderState As New RenderState
        Public ReadOnly DeviceCaps As New Caps
        Public Event DeviceReset As EventHandler
        Friend BackBuffer As Bitmap
        Private ReadOnly target As Control
        Private lastPresent As Integer

        Public Sub New(ByVal adapter As Integer, ByVal type As DeviceType, ByVal renderWindow As Control, ByVal flags As CreateFlags, ByVal presentation As PresentParameters)
            target = renderWindow
            BackBuffer = New Bitmap(target.ClientSize.Width, target.ClientSize.Height)
        End Sub

        ''' <summary>
        ''' The flags, zdepth and stencil arguments are ignored here; with no depth or stencil
        ''' buffer, only the back buffer is filled with color.
        ''' </summary>
        Public Sub Clear(ByVal flags As ClearFlags, ByVal color As Color, ByVal zdepth As Single, ByVal stencil As Integer)
            Using g As Graphics = Graphics.FromImage(BackBuffer)
                g.Clear(color)
            End Using
        End Sub

        ' A new frame follows the control's client area, which changes when the window is shown.
        Public Sub BeginScene()
            If BackBuffer.Size <> target.ClientSize AndAlso Not target.ClientSize.IsEmpty Then
                BackBuffer.Dispose()
                BackBuffer = New Bitmap(target.ClientSize.Width, target.ClientSize.Height)
            End If
        End Sub

        ''' <summary>
        ''' EndScene has an empty body in this stub, since sprites and fonts have already drawn
        ''' straight onto the back buffer.
        ''' </summary>
        Public Sub EndScene()
        End Sub

        ' Like a device that presents at its display's refresh, a frame is shown at most every 1/60 s.
        Public Sub Present()
            Dim wait As Integer = lastPresent + 16 - Environment.TickCount
            If wait > 0 Then Threading.Thread.Sleep(wait)
            lastPresent = Environment.TickCount
            Using g As Graphics = target.CreateGraphics()
                g.DrawImageUnscaled(BackBuffer, 0, 0)
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If BackBuffer IsNot Nothing Then BackBuffer.Dispose()
            BackBuffer = Nothing
        End Sub
    End Class

    Public Class Texture
        Implements IDisposable

        Friend Image As Bitmap

        Friend Sub New(ByVal image As Bitmap)
            Me.Image = image
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Image IsNot Nothing Then Image.Dispose()
            Image = Nothing
        End Sub
    End Class

    Public NotInheritable Class TextureLoader

        Public Shared Function FromFile(ByVal device As Device, ByVal srcFile As String) As Texture
            Using file As Stream = IO.File.OpenRead(srcFile), image As New Bitmap(file)
                Return New Texture(New Bitmap(image))
            End Using
        End Function

        Public Shared Function FromFile(ByVal device As Device, ByVal srcFile As String, ByVal width As Integer, ByVal height As Integer, ByVal mipLevels As Integer, ByVal usage As Usage, ByVal format As Format, ByVal pool As Pool, ByVal filter As Filter, ByVal mipFilter As Filter, ByVal colorKey As Integer) As Texture
            Using file As Stream = IO.File.OpenRead(srcFile)
                Return FromStream(device, file, 0, width, height, mipLevels, usage, format, pool, filter, mipFilter, colorKey)
            End Using
        End Function

        ' Filter.None: the image sits unscaled at the top-left of a width by height texture and the
        ' rest stays transparent. Pixels equal to colorKey (when it is not 0) become transparent.
        Public Shared Function FromStream(ByVal device As Device, ByVal stream As Stream, ByVal readBytes As Integer, ByVal width As Integer, ByVal height As Integer, ByVal mipLevels As Integer, ByVal usage As Usage, ByVal format As Format, ByVal pool As Pool, ByVal filter As Filter, ByVal mipFilter As Filter, ByVal colorKey As Integer) As Texture
            ' The readBytes, mipLevels, usage, format, pool and mipFilter arguments are ignored
            ' here; no mip chain is built and the bitmap is the only surface.
            Dim texels As New Bitmap(width, height)
            Using image As New Bitmap(stream), g As Graphics = Graphics.FromImage(texels), keyed As New Imaging.ImageAttributes()
                If colorKey <> 0 Then keyed.SetColorKey(Color.FromArgb(colorKey), Color.FromArgb(colorKey))
                g.DrawImage(image, New Rectangle(0, 0, image.Width, image.Height), 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, keyed)
            End Using
            Return New Texture(texels)
        End Function
    End Class

    Public Class Sprite
        Private ReadOnly device As Device
        Friend Surface As Graphics

        Public Sub New(ByVal device As Device)
            Me.device = device
        End Sub

        Public Sub Begin(ByVal flags As SpriteFlags)
            Surface = Graphics.FromImage(device.BackBuffer)
        End Sub

        Public Sub [End]()
            Surface.Dispose()
            Surface = Nothing
        End Sub

        ''' <summary>
        ''' The color argument is ignored in this stub, unlike Direct3D, whose Sprite.Draw modulates
        ''' the texels by that color; the texture is drawn untinted.
        ''' </summary>
        Public Sub Draw(ByVal srcTexture As Texture, ByVal center As Vector3, ByVal position As Vector3, ByVal color As Integer)
            Draw(srcTexture, New Rectangle(Point.Empty, srcTexture.Image.Size), center, position, color)
        End Sub

        ' Only the part of srcRectangle that lies inside the texture is drawn, where it would fall.
        Public Sub Draw(ByVal srcTexture As Texture, ByVal srcRectangle As Rectangle, ByVal center As Vector3, ByVal position As Vector3, ByVal color As Integer)
            Dim inside As Rectangle = Rectangle.Intersect(srcRectangle, New Rectangle(Point.Empty, srcTexture.Image.Size))
            If inside.IsEmpty Then Return
            Dim x As Integer = position.X - center.X + inside.X - srcRectangle.X
            Dim y As Integer = position.Y - center.Y + inside.Y - srcRectangle.Y
            Surface.DrawImage(srcTexture.Image, New Rectangle(x, y, inside.Width, inside.Height), inside, GraphicsUnit.Pixel)
        End Sub
    End Class

    Public Class Font
        Private ReadOnly face As System.Drawing.Font

        Public Sub New(ByVal device As Device, ByVal font As System.Drawing.Font)
            face = font
        End Sub

        Public Sub DrawText(ByVal sprite As Sprite, ByVal text As String, ByVal rect As Rectangle, ByVal format As DrawTextFormat, ByVal color As Color)
            Using brush As New SolidBrush(color), layout As New StringFormat()
                If format = DrawTextFormat.Center Then layout.Alignment = StringAlignment.Center
                sprite.Surface.DrawString(text, face, brush, rect, layout)
            End Using
        End Sub

        Public Sub DrawText(ByVal sprite As Sprite, ByVal text As String, ByVal x As Integer, ByVal y As Integer, ByVal color As Color)
            Using brush As New SolidBrush(color)
                sprite.Surface.DrawString(text, face, brush, x, y)
            End Using
        End Sub
    End Class

End Namespace
