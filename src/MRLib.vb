' Loads Direct3D textures either from image files in the Data folder beside the executable or from
' in-memory bitmaps. Every path is built from the running assembly's directory, so files are found
' relative to the program, not the current directory. The sized loaders pass pure green (0,255,0)
' as the color key, so green pixels become transparent. They differ in usage flags, mip levels and
' source.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Imaging

Imports Microsoft.WindowsMobile.DirectX
Imports Microsoft.WindowsMobile.DirectX.Direct3D

Module MRLib

    ' ----------------------------------------------------------------------------
    '
    '                       Functions
    '
    ' ----------------------------------------------------------------------------

    ' Get Application PATH
    Public Function GetAPP_Path() As String

        ' The result has no trailing separator, which is why the loaders below prepend a backslash
        ' to the data folder.
        Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

    End Function

    ' ----------------------------------------------------------------------------
    '
    '                        Load Textures /DirectX
    '
    ' ----------------------------------------------------------------------------
    Public Function Load_Textures(ByVal XDevice As Microsoft.WindowsMobile.DirectX.Direct3D.Device, ByVal str1 As String) As Microsoft.WindowsMobile.DirectX.Direct3D.Texture
        Dim PATH_Apl As String
        ' Adds the Data subfolder and a trailing separator here, so str1 is only the file name.
        PATH_Apl = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) & "\Data\"
        ' Uses the loader's default size and options with no color key, so green is not made
        ' transparent.
        Return TextureLoader.FromFile(XDevice, PATH_Apl & str1)
    End Function


    Public Function Load_Texture_X(ByVal XDEvice As Device, ByVal str1 As String, ByVal w1 As Integer, ByVal h1 As Integer) As Texture

        Dim fc As Color = Color.FromArgb(0, 255, 0)
        ' w1 and h1 set the texture size. Pool.Managed lets Direct3D restore the texture after a
        ' device loss without reloading the file.
        Return TextureLoader.FromFile(XDEvice, GetAPP_Path() & "\data\" & str1, w1, h1, _
        -1, CType(128, Usage), Format.Unknown, Pool.Managed, _
        Filter.None, Filter.None, fc.ToArgb)

    End Function

    Public Function Load_Trans_Texture(ByVal XDEvice As Device, ByVal str1 As String, _
                    ByVal w1 As Integer, ByVal h1 As Integer) As Texture


        Dim fc As Color = Color.FromArgb(0, 255, 0)
        ' Matches Load_Texture_X except that it passes Usage.None.
        Return TextureLoader.FromFile(XDEvice, GetAPP_Path() & "\data\" & str1, w1, h1, _
        -1, Usage.None, Format.Unknown, Pool.Managed, _
        Filter.None, Filter.None, fc.ToArgb)

    End Function

    Public Function Load_Texture_Stream(ByVal Xdevice As Device, ByVal img As Bitmap, _
    ByVal w1 As Integer, ByVal h1 As Integer, ByVal im1 As ImageFormat)

        Dim fc As Color = Color.FromArgb(0, 255, 0)
        Dim ms As New System.IO.MemoryStream()
        ' Encodes the bitmap in memory. The position must return to 0, or the loader would start
        ' reading at the end of the stream.
        img.Save(ms, im1)
        ms.Position = 0
        Return TextureLoader.FromStream(Xdevice, ms, CInt(ms.Length), _
                                       w1, h1, 0, _
                                        Usage.None, Format.Unknown, Pool.Managed, _
                                        Filter.None, Filter.None, fc.ToArgb)
    End Function


    ' ------ Transparent
    Public Function Load_Texture_Stream_Transparent(ByVal Xdevice As Device, ByVal img As Bitmap, _
    ByVal w1 As Integer, ByVal h1 As Integer, ByVal im1 As ImageFormat)

        Dim fc As Color = Color.FromArgb(0, 255, 0)
        Dim ms As New System.IO.MemoryStream()
        img.Save(ms, im1)
        ms.Position = 0
        ' Identical to Load_Texture_Stream, including the green key, so both produce the same
        ' transparency.
        Return TextureLoader.FromStream(Xdevice, ms, CInt(ms.Length), _
                                       w1, h1, 0, _
                                        Usage.None, Format.Unknown, Pool.Managed, _
                                        Filter.None, Filter.None, fc.ToArgb)
    End Function

End Module
