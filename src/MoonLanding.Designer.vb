Partial Class MoonLanding
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me.Timer1 = New System.Windows.Forms.Timer()
        Me.LSCore = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader()
        Me.IMG_Surface = New System.Windows.Forms.PictureBox()
        Me.SuspendLayout()
        '
        'LSCore
        '
        Me.LSCore.Columns.Add(Me.ColumnHeader1)
        Me.LSCore.Columns.Add(Me.ColumnHeader2)
        Me.LSCore.Columns.Add(Me.ColumnHeader3)
        Me.LSCore.Location = New System.Drawing.Point(27, 80)
        Me.LSCore.Name = "LSCore"
        Me.LSCore.Size = New System.Drawing.Size(92, 97)
        Me.LSCore.TabIndex = 0
        Me.LSCore.View = System.Windows.Forms.View.Details
        Me.LSCore.Visible = False
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "ColumnHeader"
        Me.ColumnHeader1.Width = 60
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "ColumnHeader"
        Me.ColumnHeader2.Width = 60
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "ColumnHeader"
        Me.ColumnHeader3.Width = 60
        '
        'IMG_Surface
        '
        Me.IMG_Surface.Location = New System.Drawing.Point(62, 236)
        Me.IMG_Surface.Name = "IMG_Surface"
        Me.IMG_Surface.Size = New System.Drawing.Size(120, 71)
        Me.IMG_Surface.Visible = False
        '
        'MoonLanding
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(240, 320)
        Me.Controls.Add(Me.IMG_Surface)
        Me.Controls.Add(Me.LSCore)
        Me.Name = "MoonLanding"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents LSCore As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents IMG_Surface As System.Windows.Forms.PictureBox
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
End Class
