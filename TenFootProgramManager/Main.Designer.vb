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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.labStatus = New System.Windows.Forms.Label
        Me.labSelected = New System.Windows.Forms.Label
        Me.listCommands = New System.Windows.Forms.ListBox
        Me.listWindows = New System.Windows.Forms.ListBox
        Me.timerStatus = New System.Windows.Forms.Timer(Me.components)
        Me.MceRemote = New TenFootClasses.TFComponents.MCERemote(Me.components)
        Me.SuspendLayout()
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
        Me.labStatus.Location = New System.Drawing.Point(583, 14)
        Me.labStatus.Name = "labStatus"
        Me.labStatus.Size = New System.Drawing.Size(28, 27)
        Me.labStatus.TabIndex = 2
        Me.labStatus.Text = "X"
        Me.labStatus.Visible = False
        '
        'labSelected
        '
        Me.labSelected.AutoEllipsis = True
        Me.labSelected.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.labSelected.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labSelected.ForeColor = System.Drawing.Color.LightGray
        Me.labSelected.Location = New System.Drawing.Point(0, 404)
        Me.labSelected.Name = "labSelected"
        Me.labSelected.Size = New System.Drawing.Size(614, 50)
        Me.labSelected.TabIndex = 3
        Me.labSelected.Text = "Selected item"
        Me.labSelected.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'listCommands
        '
        Me.listCommands.BackColor = System.Drawing.Color.White
        Me.listCommands.Dock = System.Windows.Forms.DockStyle.Left
        Me.listCommands.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.listCommands.ForeColor = System.Drawing.Color.Black
        Me.listCommands.FormattingEnabled = True
        Me.listCommands.Location = New System.Drawing.Point(0, 0)
        Me.listCommands.Name = "listCommands"
        Me.listCommands.Size = New System.Drawing.Size(145, 404)
        Me.listCommands.TabIndex = 4
        '
        'listWindows
        '
        Me.listWindows.BackColor = System.Drawing.Color.Black
        Me.listWindows.Dock = System.Windows.Forms.DockStyle.Right
        Me.listWindows.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.listWindows.ForeColor = System.Drawing.Color.Yellow
        Me.listWindows.FormattingEnabled = True
        Me.listWindows.Location = New System.Drawing.Point(146, 0)
        Me.listWindows.Name = "listWindows"
        Me.listWindows.Size = New System.Drawing.Size(468, 404)
        Me.listWindows.Sorted = True
        Me.listWindows.TabIndex = 5
        '
        'timerStatus
        '
        '
        'MceRemote
        '
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(614, 454)
        Me.Controls.Add(Me.labStatus)
        Me.Controls.Add(Me.listWindows)
        Me.Controls.Add(Me.listCommands)
        Me.Controls.Add(Me.labSelected)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Main"
        Me.Text = "Ten Foot Program Manager"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents labStatus As System.Windows.Forms.Label
    Friend WithEvents labSelected As System.Windows.Forms.Label
    Friend WithEvents listCommands As System.Windows.Forms.ListBox
    Friend WithEvents listWindows As System.Windows.Forms.ListBox
    Friend WithEvents MceRemote As TenFootClasses.TFComponents.MCERemote
    Friend WithEvents timerStatus As System.Windows.Forms.Timer
End Class
