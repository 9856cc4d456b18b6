<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CursorArrows
    Inherits System.Windows.Forms.Form

    'This form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CursorArrows))
        Me.pictureArrows = New System.Windows.Forms.PictureBox()
        Me.flashTimer = New System.Windows.Forms.Timer(Me.components)
        Me.MceRemote = New TenFootClasses.TFComponents.MCERemote(Me.components)
        CType(Me.pictureArrows, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pictureArrows
        '
        Me.pictureArrows.BackColor = System.Drawing.Color.Transparent
        Me.pictureArrows.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pictureArrows.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pictureArrows.Image = CType(resources.GetObject("pictureArrows.Image"), System.Drawing.Image)
        Me.pictureArrows.Location = New System.Drawing.Point(0, 0)
        Me.pictureArrows.Margin = New System.Windows.Forms.Padding(0)
        Me.pictureArrows.Name = "pictureArrows"
        Me.pictureArrows.Size = New System.Drawing.Size(83, 75)
        Me.pictureArrows.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pictureArrows.TabIndex = 4
        Me.pictureArrows.TabStop = False
        '
        'flashTimer
        '
        Me.flashTimer.Interval = 1000
        '
        'CursorArrows
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(83, 75)
        Me.Controls.Add(Me.pictureArrows)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "CursorArrows"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Cursor highlight"
        Me.TransparencyKey = System.Drawing.Color.White
        CType(Me.pictureArrows, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pictureArrows As System.Windows.Forms.PictureBox
    Friend WithEvents flashTimer As System.Windows.Forms.Timer
    Friend WithEvents MceRemote As TenFootClasses.TFComponents.MCERemote
End Class
