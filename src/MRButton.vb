' Holds the state of an on-screen button: a Direct3D texture, a pixel rectangle given as left,
' top, width and height, and a visibility flag. Nothing here draws the button or tests hits, so
' callers read these values and act on them.
Imports System.Windows.Forms
Imports Microsoft.WindowsMobile.DirectX
Imports Microsoft.WindowsMobile.DirectX.Direct3D


Class MRButton
    ''' <summary>
    ''' Starts True, so a new button is visible until told otherwise.
    ''' </summary>
    Private vis As Boolean = True     ' Visibled (True/False)

    ''' <summary>
    ''' Stays Nothing until TextureX is set, and this class never creates or disposes it.
    ''' </summary>
    Private Tex1 As Microsoft.WindowsMobile.DirectX.Direct3D.Texture
    Private x1 As Integer
    Private y1 As Integer
    Private w1 As Integer
    Private h1 As Integer

    Public Sub New()
        X = 0
        y = 0
        w1 = 0
        h1 = 0
    End Sub

    Public Property visible() As Boolean
        Get
            Return vis
        End Get
        Set(ByVal Valor As Boolean)
            vis = Valor
        End Set
    End Property

    Public Property TextureX() As Texture
        Get
            Return Tex1
        End Get
        Set(ByVal Valor As Texture)
            Tex1 = Valor
        End Set
    End Property

    Public Property X() As Integer
        Get
            Return x1
        End Get
        Set(ByVal Valor As Integer)
            x1 = Valor
        End Set
    End Property

    Public Property y() As Integer
        Get
            Return y1
        End Get
        Set(ByVal Valor As Integer)
            y1 = Valor
        End Set
    End Property

    Public Property width() As Integer
        Get
            Return w1
        End Get
        Set(ByVal Valor As Integer)
            w1 = Valor
        End Set
    End Property

    Public Property Height() As Integer
        Get
            Return h1
        End Get
        Set(ByVal Valor As Integer)
            h1 = Valor
        End Set
    End Property

    ''' <summary>
    ''' Sets the rectangle and visibility in one call. Position goes through the X and y properties
    ''' and size goes straight to the fields, with the same result. Sizes are stored as given,
    ''' including zero or negative values.
    ''' </summary>
    Public Sub SetButton(ByVal xa As Integer, ByVal ya As Integer, ByVal wa As Integer, ByVal ha As Integer, ByVal va As Boolean)

        X = xa
        y = ya
        w1 = wa
        h1 = ha
        vis = va

    End Sub




End Class
