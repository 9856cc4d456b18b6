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
        Me.MceRemote = New TenFootClasses.TFComponents.MCERemote(Me.components)
        Me.labStatus = New System.Windows.Forms.Label()
        Me.CheckFolderTimer = New System.Windows.Forms.Timer(Me.components)
        Me.UpdateScreenTimer = New System.Windows.Forms.Timer(Me.components)
        Me.pnlTorrent = New System.Windows.Forms.Panel()
        Me.tabTorrentDetail = New System.Windows.Forms.TabControl()
        Me.tabBasics = New System.Windows.Forms.TabPage()
        Me.labBasicsDetail = New System.Windows.Forms.Label()
        Me.tabTorrent = New System.Windows.Forms.TabPage()
        Me.labTorrentDetail = New System.Windows.Forms.Label()
        Me.tabSwarm = New System.Windows.Forms.TabPage()
        Me.labSwarmDetail = New System.Windows.Forms.Label()
        Me.pbDownloadProgress = New System.Windows.Forms.ProgressBar()
        Me.labPercent = New System.Windows.Forms.Label()
        Me.labMessage = New System.Windows.Forms.Label()
        Me.labTorrentName = New System.Windows.Forms.Label()
        Me.PreventSleepTimer = New System.Windows.Forms.Timer(Me.components)
        Me.btnYellow = New TenFootBTClient.MyButton(Me.components)
        Me.btnGreen = New TenFootBTClient.MyButton(Me.components)
        Me.btnRed = New TenFootBTClient.MyButton(Me.components)
        Me.pnlTorrent.SuspendLayout()
        Me.tabTorrentDetail.SuspendLayout()
        Me.tabBasics.SuspendLayout()
        Me.tabTorrent.SuspendLayout()
        Me.tabSwarm.SuspendLayout()
        Me.SuspendLayout()
        '
        'labStatus
        '
        Me.labStatus.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.labStatus.AutoEllipsis = True
        Me.labStatus.AutoSize = True
        Me.labStatus.BackColor = System.Drawing.Color.Red
        Me.labStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.labStatus.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.labStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labStatus.ForeColor = System.Drawing.Color.White
        Me.labStatus.Location = New System.Drawing.Point(577, 6)
        Me.labStatus.Name = "labStatus"
        Me.labStatus.Size = New System.Drawing.Size(28, 27)
        Me.labStatus.TabIndex = 1
        Me.labStatus.Text = "X"
        Me.labStatus.Visible = False
        '
        'CheckFolderTimer
        '
        '
        'UpdateScreenTimer
        '
        '
        'pnlTorrent
        '
        Me.pnlTorrent.Controls.Add(Me.tabTorrentDetail)
        Me.pnlTorrent.Controls.Add(Me.pbDownloadProgress)
        Me.pnlTorrent.Controls.Add(Me.labPercent)
        Me.pnlTorrent.Location = New System.Drawing.Point(7, 39)
        Me.pnlTorrent.Name = "pnlTorrent"
        Me.pnlTorrent.Size = New System.Drawing.Size(605, 313)
        Me.pnlTorrent.TabIndex = 2
        Me.pnlTorrent.Visible = False
        '
        'tabTorrentDetail
        '
        Me.tabTorrentDetail.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.tabTorrentDetail.Controls.Add(Me.tabBasics)
        Me.tabTorrentDetail.Controls.Add(Me.tabTorrent)
        Me.tabTorrentDetail.Controls.Add(Me.tabSwarm)
        Me.tabTorrentDetail.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabTorrentDetail.Location = New System.Drawing.Point(10, 34)
        Me.tabTorrentDetail.Name = "tabTorrentDetail"
        Me.tabTorrentDetail.SelectedIndex = 0
        Me.tabTorrentDetail.Size = New System.Drawing.Size(591, 276)
        Me.tabTorrentDetail.SizeMode = System.Windows.Forms.TabSizeMode.FillToRight
        Me.tabTorrentDetail.TabIndex = 2
        '
        'tabBasics
        '
        Me.tabBasics.BackColor = System.Drawing.Color.Black
        Me.tabBasics.Controls.Add(Me.labBasicsDetail)
        Me.tabBasics.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabBasics.ForeColor = System.Drawing.Color.Yellow
        Me.tabBasics.Location = New System.Drawing.Point(4, 32)
        Me.tabBasics.Name = "tabBasics"
        Me.tabBasics.Padding = New System.Windows.Forms.Padding(3)
        Me.tabBasics.Size = New System.Drawing.Size(583, 240)
        Me.tabBasics.TabIndex = 0
        Me.tabBasics.Text = "Basics"
        Me.tabBasics.UseVisualStyleBackColor = True
        '
        'labBasicsDetail
        '
        Me.labBasicsDetail.AutoSize = True
        Me.labBasicsDetail.Location = New System.Drawing.Point(3, 3)
        Me.labBasicsDetail.Name = "labBasicsDetail"
        Me.labBasicsDetail.Size = New System.Drawing.Size(160, 25)
        Me.labBasicsDetail.TabIndex = 0
        Me.labBasicsDetail.Text = "labBasicsDetail"
        '
        'tabTorrent
        '
        Me.tabTorrent.BackColor = System.Drawing.Color.Black
        Me.tabTorrent.Controls.Add(Me.labTorrentDetail)
        Me.tabTorrent.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabTorrent.ForeColor = System.Drawing.Color.Yellow
        Me.tabTorrent.Location = New System.Drawing.Point(4, 32)
        Me.tabTorrent.Name = "tabTorrent"
        Me.tabTorrent.Padding = New System.Windows.Forms.Padding(3)
        Me.tabTorrent.Size = New System.Drawing.Size(583, 240)
        Me.tabTorrent.TabIndex = 1
        Me.tabTorrent.Text = "Torrent"
        Me.tabTorrent.UseVisualStyleBackColor = True
        '
        'labTorrentDetail
        '
        Me.labTorrentDetail.AutoSize = True
        Me.labTorrentDetail.Location = New System.Drawing.Point(3, 3)
        Me.labTorrentDetail.Name = "labTorrentDetail"
        Me.labTorrentDetail.Size = New System.Drawing.Size(165, 25)
        Me.labTorrentDetail.TabIndex = 1
        Me.labTorrentDetail.Text = "labTorrentDetail"
        '
        'tabSwarm
        '
        Me.tabSwarm.BackColor = System.Drawing.Color.Black
        Me.tabSwarm.Controls.Add(Me.labSwarmDetail)
        Me.tabSwarm.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabSwarm.ForeColor = System.Drawing.Color.Yellow
        Me.tabSwarm.Location = New System.Drawing.Point(4, 32)
        Me.tabSwarm.Name = "tabSwarm"
        Me.tabSwarm.Size = New System.Drawing.Size(583, 240)
        Me.tabSwarm.TabIndex = 2
        Me.tabSwarm.Text = "Swarm"
        Me.tabSwarm.UseVisualStyleBackColor = True
        '
        'labSwarmDetail
        '
        Me.labSwarmDetail.AutoSize = True
        Me.labSwarmDetail.Location = New System.Drawing.Point(3, 3)
        Me.labSwarmDetail.Name = "labSwarmDetail"
        Me.labSwarmDetail.Size = New System.Drawing.Size(161, 25)
        Me.labSwarmDetail.TabIndex = 2
        Me.labSwarmDetail.Text = "labSwarmDetail"
        '
        'pbDownloadProgress
        '
        Me.pbDownloadProgress.BackColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer))
        Me.pbDownloadProgress.ForeColor = System.Drawing.Color.Green
        Me.pbDownloadProgress.Location = New System.Drawing.Point(9, 3)
        Me.pbDownloadProgress.Name = "pbDownloadProgress"
        Me.pbDownloadProgress.Size = New System.Drawing.Size(496, 25)
        Me.pbDownloadProgress.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pbDownloadProgress.TabIndex = 0
        '
        'labPercent
        '
        Me.labPercent.AutoSize = True
        Me.labPercent.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labPercent.ForeColor = System.Drawing.Color.White
        Me.labPercent.Location = New System.Drawing.Point(511, 3)
        Me.labPercent.Name = "labPercent"
        Me.labPercent.Size = New System.Drawing.Size(31, 25)
        Me.labPercent.TabIndex = 1
        Me.labPercent.Text = "%"
        '
        'labMessage
        '
        Me.labMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labMessage.ForeColor = System.Drawing.Color.Yellow
        Me.labMessage.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.labMessage.Location = New System.Drawing.Point(12, 70)
        Me.labMessage.Name = "labMessage"
        Me.labMessage.Size = New System.Drawing.Size(596, 282)
        Me.labMessage.TabIndex = 3
        Me.labMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'labTorrentName
        '
        Me.labTorrentName.AutoEllipsis = True
        Me.labTorrentName.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTorrentName.ForeColor = System.Drawing.Color.White
        Me.labTorrentName.Location = New System.Drawing.Point(4, 9)
        Me.labTorrentName.Name = "labTorrentName"
        Me.labTorrentName.Size = New System.Drawing.Size(604, 25)
        Me.labTorrentName.TabIndex = 0
        Me.labTorrentName.Text = "labTorrentName"
        '
        'PreventSleepTimer
        '
        Me.PreventSleepTimer.Enabled = True
        Me.PreventSleepTimer.Interval = 30000
        '
        'btnYellow
        '
        Me.btnYellow.BackColor = System.Drawing.Color.Yellow
        Me.btnYellow.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnYellow.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnYellow.ForeColor = System.Drawing.Color.Black
        Me.btnYellow.Location = New System.Drawing.Point(317, 358)
        Me.btnYellow.Name = "btnYellow"
        Me.btnYellow.Size = New System.Drawing.Size(140, 90)
        Me.btnYellow.TabIndex = 6
        Me.btnYellow.Text = "Change status"
        Me.btnYellow.UseVisualStyleBackColor = False
        Me.btnYellow.Visible = False
        '
        'btnGreen
        '
        Me.btnGreen.BackColor = System.Drawing.Color.Green
        Me.btnGreen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGreen.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGreen.ForeColor = System.Drawing.Color.White
        Me.btnGreen.Location = New System.Drawing.Point(162, 358)
        Me.btnGreen.Name = "btnGreen"
        Me.btnGreen.Size = New System.Drawing.Size(140, 90)
        Me.btnGreen.TabIndex = 5
        Me.btnGreen.Text = "Tuning"
        Me.btnGreen.UseVisualStyleBackColor = False
        '
        'btnRed
        '
        Me.btnRed.BackColor = System.Drawing.Color.Red
        Me.btnRed.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRed.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRed.ForeColor = System.Drawing.Color.White
        Me.btnRed.Location = New System.Drawing.Point(7, 358)
        Me.btnRed.Name = "btnRed"
        Me.btnRed.Size = New System.Drawing.Size(140, 90)
        Me.btnRed.TabIndex = 4
        Me.btnRed.Text = "Exit"
        Me.btnRed.UseVisualStyleBackColor = False
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(614, 454)
        Me.Controls.Add(Me.labStatus)
        Me.Controls.Add(Me.pnlTorrent)
        Me.Controls.Add(Me.labMessage)
        Me.Controls.Add(Me.btnYellow)
        Me.Controls.Add(Me.btnGreen)
        Me.Controls.Add(Me.btnRed)
        Me.Controls.Add(Me.labTorrentName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Main"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "BitTorrent Client"
        Me.pnlTorrent.ResumeLayout(False)
        Me.pnlTorrent.PerformLayout()
        Me.tabTorrentDetail.ResumeLayout(False)
        Me.tabBasics.ResumeLayout(False)
        Me.tabBasics.PerformLayout()
        Me.tabTorrent.ResumeLayout(False)
        Me.tabTorrent.PerformLayout()
        Me.tabSwarm.ResumeLayout(False)
        Me.tabSwarm.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnYellow As MyButton
    Friend WithEvents btnGreen As MyButton
    Friend WithEvents btnRed As MyButton
    Friend WithEvents MceRemote As TenFootClasses.TFComponents.MCERemote
    Friend WithEvents labStatus As System.Windows.Forms.Label
    Friend WithEvents CheckFolderTimer As System.Windows.Forms.Timer
    Friend WithEvents UpdateScreenTimer As System.Windows.Forms.Timer
    Friend WithEvents pnlTorrent As System.Windows.Forms.Panel
    Friend WithEvents labMessage As System.Windows.Forms.Label
    Friend WithEvents labTorrentName As System.Windows.Forms.Label
    Friend WithEvents labPercent As System.Windows.Forms.Label
    Friend WithEvents pbDownloadProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents tabTorrentDetail As System.Windows.Forms.TabControl
    Friend WithEvents tabBasics As System.Windows.Forms.TabPage
    Friend WithEvents tabTorrent As System.Windows.Forms.TabPage
    Friend WithEvents tabSwarm As System.Windows.Forms.TabPage
    Friend WithEvents labBasicsDetail As System.Windows.Forms.Label
    Friend WithEvents labTorrentDetail As System.Windows.Forms.Label
    Friend WithEvents labSwarmDetail As System.Windows.Forms.Label
    Friend WithEvents PreventSleepTimer As System.Windows.Forms.Timer

End Class
