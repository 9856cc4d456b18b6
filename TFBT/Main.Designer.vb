<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.btnRed = New System.Windows.Forms.Button
        Me.labVersion = New System.Windows.Forms.Label
        Me.labMessage = New System.Windows.Forms.Label
        Me.MceRemote = New TenFootClasses.TFComponents.MCERemote(Me.components)
        Me.CloseTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'btnRed
        '
        Me.btnRed.BackColor = System.Drawing.Color.Red
        Me.btnRed.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRed.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRed.ForeColor = System.Drawing.Color.White
        Me.btnRed.Location = New System.Drawing.Point(4, 324)
        Me.btnRed.Name = "btnRed"
        Me.btnRed.Size = New System.Drawing.Size(140, 90)
        Me.btnRed.TabIndex = 26
        Me.btnRed.Text = "Close"
        Me.btnRed.UseVisualStyleBackColor = False
        '
        'labVersion
        '
        Me.labVersion.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labVersion.AutoEllipsis = True
        Me.labVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labVersion.ForeColor = System.Drawing.Color.LightGray
        Me.labVersion.Location = New System.Drawing.Point(305, 386)
        Me.labVersion.Name = "labVersion"
        Me.labVersion.Size = New System.Drawing.Size(305, 28)
        Me.labVersion.TabIndex = 29
        Me.labVersion.Text = "Version"
        Me.labVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'labMessage
        '
        Me.labMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labMessage.ForeColor = System.Drawing.Color.Yellow
        Me.labMessage.Location = New System.Drawing.Point(12, 9)
        Me.labMessage.Name = "labMessage"
        Me.labMessage.Size = New System.Drawing.Size(590, 301)
        Me.labMessage.TabIndex = 30
        '
        'CloseTimer
        '
        Me.CloseTimer.Interval = 1000
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(614, 427)
        Me.Controls.Add(Me.labMessage)
        Me.Controls.Add(Me.labVersion)
        Me.Controls.Add(Me.btnRed)
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Main"
        Me.Text = "Ten Foot BitTorrent Handler"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents MceRemote As TenFootClasses.TFComponents.MCERemote
    Friend WithEvents btnRed As System.Windows.Forms.Button
    Friend WithEvents labVersion As System.Windows.Forms.Label
    Friend WithEvents labMessage As System.Windows.Forms.Label
    Friend WithEvents CloseTimer As System.Windows.Forms.Timer

End Class
