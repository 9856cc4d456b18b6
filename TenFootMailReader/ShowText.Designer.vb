<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ShowText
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ShowText))
        Me.btnRed = New System.Windows.Forms.Button()
        Me.btnGreen = New System.Windows.Forms.Button()
        Me.labStatus = New System.Windows.Forms.Label()
        Me.timerStatus = New System.Windows.Forms.Timer(Me.components)
        Me.MceRemote = New TenFootClasses.TFComponents.MCERemote(Me.components)
        Me.txtText = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'btnRed
        '
        Me.btnRed.BackColor = System.Drawing.Color.Red
        Me.btnRed.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRed.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRed.ForeColor = System.Drawing.Color.White
        Me.btnRed.Location = New System.Drawing.Point(7, 378)
        Me.btnRed.Name = "btnRed"
        Me.btnRed.Size = New System.Drawing.Size(140, 90)
        Me.btnRed.TabIndex = 1
        Me.btnRed.Text = "Exit"
        Me.btnRed.UseVisualStyleBackColor = False
        Me.btnRed.Visible = False
        '
        'btnGreen
        '
        Me.btnGreen.BackColor = System.Drawing.Color.Green
        Me.btnGreen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGreen.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGreen.ForeColor = System.Drawing.Color.White
        Me.btnGreen.Location = New System.Drawing.Point(162, 378)
        Me.btnGreen.Name = "btnGreen"
        Me.btnGreen.Size = New System.Drawing.Size(140, 90)
        Me.btnGreen.TabIndex = 2
        Me.btnGreen.UseVisualStyleBackColor = False
        Me.btnGreen.Visible = False
        '
        'labStatus
        '
        Me.labStatus.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.labStatus.AutoEllipsis = True
        Me.labStatus.AutoSize = True
        Me.labStatus.BackColor = System.Drawing.Color.Black
        Me.labStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.labStatus.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.labStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labStatus.ForeColor = System.Drawing.Color.White
        Me.labStatus.Location = New System.Drawing.Point(600, 19)
        Me.labStatus.Name = "labStatus"
        Me.labStatus.Size = New System.Drawing.Size(28, 27)
        Me.labStatus.TabIndex = 5
        Me.labStatus.Text = "X"
        Me.labStatus.Visible = False
        '
        'txtText
        '
        Me.txtText.BackColor = System.Drawing.Color.Black
        Me.txtText.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtText.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtText.ForeColor = System.Drawing.Color.Yellow
        Me.txtText.Location = New System.Drawing.Point(12, 12)
        Me.txtText.Margin = New System.Windows.Forms.Padding(30, 3, 3, 3)
        Me.txtText.Multiline = True
        Me.txtText.Name = "txtText"
        Me.txtText.ReadOnly = True
        Me.txtText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtText.Size = New System.Drawing.Size(596, 456)
        Me.txtText.TabIndex = 6
        '
        'ShowText
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(620, 480)
        Me.Controls.Add(Me.labStatus)
        Me.Controls.Add(Me.btnGreen)
        Me.Controls.Add(Me.btnRed)
        Me.Controls.Add(Me.txtText)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ShowText"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "ShowText"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnRed As System.Windows.Forms.Button
    Friend WithEvents btnGreen As System.Windows.Forms.Button
    Friend WithEvents MceRemote As TenFootClasses.TFComponents.MCERemote
    Friend WithEvents labStatus As System.Windows.Forms.Label
    Friend WithEvents timerStatus As System.Windows.Forms.Timer
    Friend WithEvents txtText As System.Windows.Forms.TextBox
End Class
