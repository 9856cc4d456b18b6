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
        Me.MceRemote = New TenFootClasses.TFComponents.MCERemote(Me.components)
        Me.browserMain = New System.Windows.Forms.WebBrowser
        Me.labStatus = New System.Windows.Forms.Label
        Me.timerStatus = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'browserMain
        '
        Me.browserMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.browserMain.Location = New System.Drawing.Point(0, 0)
        Me.browserMain.MinimumSize = New System.Drawing.Size(20, 20)
        Me.browserMain.Name = "browserMain"
        Me.browserMain.ScriptErrorsSuppressed = True
        Me.browserMain.Size = New System.Drawing.Size(640, 480)
        Me.browserMain.TabIndex = 0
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
        Me.labStatus.TabIndex = 1
        Me.labStatus.Text = "X"
        Me.labStatus.Visible = False
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(640, 480)
        Me.Controls.Add(Me.labStatus)
        Me.Controls.Add(Me.browserMain)
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "Main"
        Me.Text = "Ten Foot Browser"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MceRemote As TenFootClasses.TFComponents.MCERemote
    Friend WithEvents browserMain As System.Windows.Forms.WebBrowser
    Friend WithEvents labStatus As System.Windows.Forms.Label
    Friend WithEvents timerStatus As System.Windows.Forms.Timer

End Class
