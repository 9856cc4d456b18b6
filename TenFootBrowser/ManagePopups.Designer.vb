<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ManagePopups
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ManagePopups))
        Me.btnRed = New System.Windows.Forms.Button()
        Me.btnGreen = New System.Windows.Forms.Button()
        Me.btnYellow = New System.Windows.Forms.Button()
        Me.timerStatus = New System.Windows.Forms.Timer(Me.components)
        Me.labPopupStatus = New System.Windows.Forms.Label()
        Me.btnBlue = New System.Windows.Forms.Button()
        Me.MceRemote = New TenFootClasses.TFComponents.MCERemote(Me.components)
        Me.SuspendLayout()
        '
        'btnRed
        '
        Me.btnRed.BackColor = System.Drawing.Color.Red
        Me.btnRed.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRed.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRed.ForeColor = System.Drawing.Color.White
        Me.btnRed.Location = New System.Drawing.Point(7, 302)
        Me.btnRed.Name = "btnRed"
        Me.btnRed.Size = New System.Drawing.Size(140, 90)
        Me.btnRed.TabIndex = 2
        Me.btnRed.Text = "Exit"
        Me.btnRed.UseVisualStyleBackColor = False
        '
        'btnGreen
        '
        Me.btnGreen.BackColor = System.Drawing.Color.Green
        Me.btnGreen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGreen.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGreen.ForeColor = System.Drawing.Color.White
        Me.btnGreen.Location = New System.Drawing.Point(162, 302)
        Me.btnGreen.Name = "btnGreen"
        Me.btnGreen.Size = New System.Drawing.Size(140, 90)
        Me.btnGreen.TabIndex = 3
        Me.btnGreen.Text = "Allow popups by default"
        Me.btnGreen.UseVisualStyleBackColor = False
        '
        'btnYellow
        '
        Me.btnYellow.BackColor = System.Drawing.Color.Yellow
        Me.btnYellow.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnYellow.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnYellow.ForeColor = System.Drawing.Color.Black
        Me.btnYellow.Location = New System.Drawing.Point(317, 302)
        Me.btnYellow.Name = "btnYellow"
        Me.btnYellow.Size = New System.Drawing.Size(140, 90)
        Me.btnYellow.TabIndex = 4
        Me.btnYellow.Text = "Allow popups for this site"
        Me.btnYellow.UseVisualStyleBackColor = False
        '
        'labPopupStatus
        '
        Me.labPopupStatus.AutoEllipsis = True
        Me.labPopupStatus.AutoSize = True
        Me.labPopupStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labPopupStatus.ForeColor = System.Drawing.Color.Yellow
        Me.labPopupStatus.Location = New System.Drawing.Point(12, 9)
        Me.labPopupStatus.MaximumSize = New System.Drawing.Size(582, 296)
        Me.labPopupStatus.Name = "labPopupStatus"
        Me.labPopupStatus.Size = New System.Drawing.Size(0, 37)
        Me.labPopupStatus.TabIndex = 0
        '
        'btnBlue
        '
        Me.btnBlue.BackColor = System.Drawing.Color.Blue
        Me.btnBlue.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBlue.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBlue.ForeColor = System.Drawing.Color.White
        Me.btnBlue.Location = New System.Drawing.Point(472, 302)
        Me.btnBlue.Name = "btnBlue"
        Me.btnBlue.Size = New System.Drawing.Size(140, 90)
        Me.btnBlue.TabIndex = 5
        Me.btnBlue.Text = "Allow denied popup"
        Me.btnBlue.UseVisualStyleBackColor = False
        '
        'ManagePopups
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(620, 400)
        Me.Controls.Add(Me.btnBlue)
        Me.Controls.Add(Me.btnYellow)
        Me.Controls.Add(Me.btnGreen)
        Me.Controls.Add(Me.btnRed)
        Me.Controls.Add(Me.labPopupStatus)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ManagePopups"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Manage popups"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnRed As System.Windows.Forms.Button
    Friend WithEvents btnGreen As System.Windows.Forms.Button
    Friend WithEvents btnYellow As System.Windows.Forms.Button
    Friend WithEvents MceRemote As TenFootClasses.TFComponents.MCERemote
    Friend WithEvents timerStatus As System.Windows.Forms.Timer
    Friend WithEvents labPopupStatus As System.Windows.Forms.Label
    Friend WithEvents btnBlue As System.Windows.Forms.Button

End Class
