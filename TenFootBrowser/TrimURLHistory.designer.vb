Imports TenFootClasses
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TrimURLHistory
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TrimURLHistory))
        Me.btnRed = New System.Windows.Forms.Button
        Me.btnGreen = New System.Windows.Forms.Button
        Me.btnYellow = New System.Windows.Forms.Button
        Me.pickerTrimDate = New System.Windows.Forms.DateTimePicker
        Me.labStatus = New System.Windows.Forms.Label
        Me.timerStatus = New System.Windows.Forms.Timer(Me.components)
        Me.MceRemote = New TenFootClasses.TFComponents.MCERemote(Me.components)
        Me.SuspendLayout()
        '
        'btnRed
        '
        Me.btnRed.BackColor = System.Drawing.Color.Red
        Me.btnRed.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRed.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRed.ForeColor = System.Drawing.Color.White
        Me.btnRed.Location = New System.Drawing.Point(7, 94)
        Me.btnRed.Name = "btnRed"
        Me.btnRed.Size = New System.Drawing.Size(140, 90)
        Me.btnRed.TabIndex = 1
        Me.btnRed.Text = "Exit"
        Me.btnRed.UseVisualStyleBackColor = False
        '
        'btnGreen
        '
        Me.btnGreen.BackColor = System.Drawing.Color.Green
        Me.btnGreen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGreen.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGreen.ForeColor = System.Drawing.Color.White
        Me.btnGreen.Location = New System.Drawing.Point(162, 94)
        Me.btnGreen.Name = "btnGreen"
        Me.btnGreen.Size = New System.Drawing.Size(140, 90)
        Me.btnGreen.TabIndex = 2
        Me.btnGreen.Text = "Delete history prior to this date"
        Me.btnGreen.UseVisualStyleBackColor = False
        '
        'btnYellow
        '
        Me.btnYellow.BackColor = System.Drawing.Color.Yellow
        Me.btnYellow.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnYellow.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnYellow.ForeColor = System.Drawing.Color.Black
        Me.btnYellow.Location = New System.Drawing.Point(317, 94)
        Me.btnYellow.Name = "btnYellow"
        Me.btnYellow.Size = New System.Drawing.Size(140, 90)
        Me.btnYellow.TabIndex = 3
        Me.btnYellow.Text = "Delete all history"
        Me.btnYellow.UseVisualStyleBackColor = False
        '
        'pickerTrimDate
        '
        Me.pickerTrimDate.CustomFormat = "d MMMM yyyy"
        Me.pickerTrimDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 36.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pickerTrimDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.pickerTrimDate.Location = New System.Drawing.Point(12, 12)
        Me.pickerTrimDate.Name = "pickerTrimDate"
        Me.pickerTrimDate.ShowUpDown = True
        Me.pickerTrimDate.Size = New System.Drawing.Size(596, 62)
        Me.pickerTrimDate.TabIndex = 0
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
        Me.labStatus.Location = New System.Drawing.Point(600, 9)
        Me.labStatus.Name = "labStatus"
        Me.labStatus.Size = New System.Drawing.Size(28, 27)
        Me.labStatus.TabIndex = 4
        Me.labStatus.Text = "X"
        Me.labStatus.Visible = False
        '
        'timerStatus
        '
        '
        'MceRemote
        '
        '
        'TrimURLHistory
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(620, 200)
        Me.Controls.Add(Me.labStatus)
        Me.Controls.Add(Me.pickerTrimDate)
        Me.Controls.Add(Me.btnYellow)
        Me.Controls.Add(Me.btnGreen)
        Me.Controls.Add(Me.btnRed)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "TrimURLHistory"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Trim URL history"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnRed As System.Windows.Forms.Button
    Friend WithEvents btnGreen As System.Windows.Forms.Button
    Friend WithEvents btnYellow As System.Windows.Forms.Button
    Friend WithEvents MceRemote As TFComponents.MCERemote
    Friend WithEvents pickerTrimDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents labStatus As System.Windows.Forms.Label
    Friend WithEvents timerStatus As System.Windows.Forms.Timer
End Class
