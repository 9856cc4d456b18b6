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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.timerDoubleClick = New System.Windows.Forms.Timer(Me.components)
        Me.MceRemote = New TenFootClasses.TFComponents.MCERemote(Me.components)
        Me.listActions = New System.Windows.Forms.ListBox
        Me.btnGreen = New System.Windows.Forms.Button
        Me.btnRed = New System.Windows.Forms.Button
        Me.labStatus = New System.Windows.Forms.Label
        Me.timerStatus = New System.Windows.Forms.Timer(Me.components)
        Me.labVersion = New System.Windows.Forms.Label
        Me.timerPreventSleep = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'timerDoubleClick
        '
        Me.timerDoubleClick.Interval = 500
        '
        'listActions
        '
        Me.listActions.BackColor = System.Drawing.Color.White
        Me.listActions.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.listActions.ForeColor = System.Drawing.Color.Black
        Me.listActions.FormattingEnabled = True
        Me.listActions.Location = New System.Drawing.Point(4, 5)
        Me.listActions.Name = "listActions"
        Me.listActions.Size = New System.Drawing.Size(606, 329)
        Me.listActions.TabIndex = 25
        '
        'btnGreen
        '
        Me.btnGreen.BackColor = System.Drawing.Color.Green
        Me.btnGreen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGreen.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGreen.ForeColor = System.Drawing.Color.White
        Me.btnGreen.Location = New System.Drawing.Point(159, 351)
        Me.btnGreen.Name = "btnGreen"
        Me.btnGreen.Size = New System.Drawing.Size(140, 90)
        Me.btnGreen.TabIndex = 27
        Me.btnGreen.Text = "Launch selected option"
        Me.btnGreen.UseVisualStyleBackColor = False
        '
        'btnRed
        '
        Me.btnRed.BackColor = System.Drawing.Color.Red
        Me.btnRed.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRed.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRed.ForeColor = System.Drawing.Color.White
        Me.btnRed.Location = New System.Drawing.Point(4, 351)
        Me.btnRed.Name = "btnRed"
        Me.btnRed.Size = New System.Drawing.Size(140, 90)
        Me.btnRed.TabIndex = 26
        Me.btnRed.Text = "No action"
        Me.btnRed.UseVisualStyleBackColor = False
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
        Me.labStatus.Location = New System.Drawing.Point(582, 19)
        Me.labStatus.Name = "labStatus"
        Me.labStatus.Size = New System.Drawing.Size(28, 27)
        Me.labStatus.TabIndex = 28
        Me.labStatus.Text = "X"
        Me.labStatus.Visible = False
        '
        'timerStatus
        '
        '
        'labVersion
        '
        Me.labVersion.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labVersion.AutoEllipsis = True
        Me.labVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labVersion.ForeColor = System.Drawing.Color.LightGray
        Me.labVersion.Location = New System.Drawing.Point(305, 413)
        Me.labVersion.Name = "labVersion"
        Me.labVersion.Size = New System.Drawing.Size(305, 28)
        Me.labVersion.TabIndex = 29
        Me.labVersion.Text = "Version"
        Me.labVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'timerPreventSleep
        '
        Me.timerPreventSleep.Interval = 30000
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(614, 454)
        Me.Controls.Add(Me.labVersion)
        Me.Controls.Add(Me.labStatus)
        Me.Controls.Add(Me.listActions)
        Me.Controls.Add(Me.btnGreen)
        Me.Controls.Add(Me.btnRed)
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Main"
        Me.Text = "Ten Foot Launcher"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MceRemote As TenFootClasses.TFComponents.MCERemote
    Friend WithEvents timerDoubleClick As System.Windows.Forms.Timer
    Friend WithEvents listActions As System.Windows.Forms.ListBox
    Friend WithEvents btnGreen As System.Windows.Forms.Button
    Friend WithEvents btnRed As System.Windows.Forms.Button
    Friend WithEvents labStatus As System.Windows.Forms.Label
    Friend WithEvents timerStatus As System.Windows.Forms.Timer
    Friend WithEvents labVersion As System.Windows.Forms.Label
    Friend WithEvents timerPreventSleep As System.Windows.Forms.Timer

End Class
