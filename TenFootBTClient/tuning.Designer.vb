<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Tuning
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Tuning))
        Me.labTuning28 = New System.Windows.Forms.Label
        Me.btnBlue = New System.Windows.Forms.Button
        Me.btnYellow = New System.Windows.Forms.Button
        Me.btnGreen = New System.Windows.Forms.Button
        Me.btnRed = New System.Windows.Forms.Button
        Me.pnlControls1 = New System.Windows.Forms.Panel
        Me.labTuning10 = New System.Windows.Forms.Label
        Me.labLowDownloadRate2 = New System.Windows.Forms.Label
        Me.labTuning15 = New System.Windows.Forms.Label
        Me.nupdResuscitateAfterLowDLRate = New System.Windows.Forms.NumericUpDown
        Me.labTuning16 = New System.Windows.Forms.Label
        Me.nupdLowDownloadRate = New System.Windows.Forms.NumericUpDown
        Me.labTuning14 = New System.Windows.Forms.Label
        Me.labLowUploadRate2 = New System.Windows.Forms.Label
        Me.labTuning12 = New System.Windows.Forms.Label
        Me.nupdStopSeedingAfterLowULRate = New System.Windows.Forms.NumericUpDown
        Me.labTuning13 = New System.Windows.Forms.Label
        Me.nupdLowUploadRate = New System.Windows.Forms.NumericUpDown
        Me.labTuning11 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.llRemoveUPnP = New System.Windows.Forms.LinkLabel
        Me.labTuning7 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.labStopSeedingRatio = New System.Windows.Forms.Label
        Me.nupdStopSeedingRatio = New System.Windows.Forms.NumericUpDown
        Me.llStayAwakeSeeding = New System.Windows.Forms.LinkLabel
        Me.labTuning9 = New System.Windows.Forms.Label
        Me.llStayAwakeDownloading = New System.Windows.Forms.LinkLabel
        Me.labTuning8 = New System.Windows.Forms.Label
        Me.llUPnP = New System.Windows.Forms.LinkLabel
        Me.labTuning6 = New System.Windows.Forms.Label
        Me.nupdMaxDLRate = New System.Windows.Forms.NumericUpDown
        Me.labTuning5 = New System.Windows.Forms.Label
        Me.nupdPort = New System.Windows.Forms.NumericUpDown
        Me.labTuning4 = New System.Windows.Forms.Label
        Me.nupdMaxULRate = New System.Windows.Forms.NumericUpDown
        Me.labTuning3 = New System.Windows.Forms.Label
        Me.pnlControls2 = New System.Windows.Forms.Panel
        Me.Label12 = New System.Windows.Forms.Label
        Me.nupdBandwidthShareFactor3 = New System.Windows.Forms.NumericUpDown
        Me.Label11 = New System.Windows.Forms.Label
        Me.nupdBandwidthShareFactor2 = New System.Windows.Forms.NumericUpDown
        Me.Label10 = New System.Windows.Forms.Label
        Me.labTuning27 = New System.Windows.Forms.Label
        Me.nupdBandwidthShareFactor1 = New System.Windows.Forms.NumericUpDown
        Me.labTuning26 = New System.Windows.Forms.Label
        Me.nupdMaximumConnections = New System.Windows.Forms.NumericUpDown
        Me.labTuning25 = New System.Windows.Forms.Label
        Me.nupdNumberOfUploadSlots = New System.Windows.Forms.NumericUpDown
        Me.labTuning24 = New System.Windows.Forms.Label
        Me.labTuning23 = New System.Windows.Forms.Label
        Me.nupdLogProgressInterval = New System.Windows.Forms.NumericUpDown
        Me.llIsLogging = New System.Windows.Forms.LinkLabel
        Me.labTuning22 = New System.Windows.Forms.Label
        Me.labTuning21 = New System.Windows.Forms.Label
        Me.labTuning20 = New System.Windows.Forms.Label
        Me.nupdSaveProgressInterval = New System.Windows.Forms.NumericUpDown
        Me.labTuning19 = New System.Windows.Forms.Label
        Me.labTuning18 = New System.Windows.Forms.Label
        Me.nupdDisplayUpdateInterval = New System.Windows.Forms.NumericUpDown
        Me.labTuning17 = New System.Windows.Forms.Label
        Me.nupdMaximumConcurrentDownloads = New System.Windows.Forms.NumericUpDown
        Me.MceRemote = New TenFootClasses.TFComponents.MCERemote(Me.components)
        Me.pnlControls1.SuspendLayout()
        CType(Me.nupdResuscitateAfterLowDLRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupdLowDownloadRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupdStopSeedingAfterLowULRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupdLowUploadRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupdStopSeedingRatio, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupdMaxDLRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupdPort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupdMaxULRate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlControls2.SuspendLayout()
        CType(Me.nupdBandwidthShareFactor3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupdBandwidthShareFactor2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupdBandwidthShareFactor1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupdMaximumConnections, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupdNumberOfUploadSlots, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupdLogProgressInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupdSaveProgressInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupdDisplayUpdateInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupdMaximumConcurrentDownloads, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'labTuning28
        '
        Me.labTuning28.AutoEllipsis = True
        Me.labTuning28.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning28.ForeColor = System.Drawing.Color.White
        Me.labTuning28.Location = New System.Drawing.Point(4, 9)
        Me.labTuning28.Name = "labTuning28"
        Me.labTuning28.Size = New System.Drawing.Size(604, 25)
        Me.labTuning28.TabIndex = 0
        Me.labTuning28.Text = "Tune BitTorrent client settings"
        '
        'btnBlue
        '
        Me.btnBlue.BackColor = System.Drawing.Color.Blue
        Me.btnBlue.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBlue.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBlue.ForeColor = System.Drawing.Color.White
        Me.btnBlue.Location = New System.Drawing.Point(468, 378)
        Me.btnBlue.Name = "btnBlue"
        Me.btnBlue.Size = New System.Drawing.Size(140, 90)
        Me.btnBlue.TabIndex = 6
        Me.btnBlue.Text = "More settings"
        Me.btnBlue.UseVisualStyleBackColor = False
        '
        'btnYellow
        '
        Me.btnYellow.BackColor = System.Drawing.Color.Yellow
        Me.btnYellow.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnYellow.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnYellow.ForeColor = System.Drawing.Color.Black
        Me.btnYellow.Location = New System.Drawing.Point(312, 378)
        Me.btnYellow.Name = "btnYellow"
        Me.btnYellow.Size = New System.Drawing.Size(140, 90)
        Me.btnYellow.TabIndex = 5
        Me.btnYellow.Text = "Complete your changes"
        Me.btnYellow.UseVisualStyleBackColor = False
        '
        'btnGreen
        '
        Me.btnGreen.BackColor = System.Drawing.Color.Green
        Me.btnGreen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGreen.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGreen.ForeColor = System.Drawing.Color.White
        Me.btnGreen.Location = New System.Drawing.Point(157, 378)
        Me.btnGreen.Name = "btnGreen"
        Me.btnGreen.Size = New System.Drawing.Size(140, 90)
        Me.btnGreen.TabIndex = 4
        Me.btnGreen.Text = "Toggle Yes/No"
        Me.btnGreen.UseVisualStyleBackColor = False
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
        Me.btnRed.TabIndex = 3
        Me.btnRed.Text = "Exit without change"
        Me.btnRed.UseVisualStyleBackColor = False
        '
        'pnlControls1
        '
        Me.pnlControls1.AutoScroll = True
        Me.pnlControls1.Controls.Add(Me.labTuning10)
        Me.pnlControls1.Controls.Add(Me.labLowDownloadRate2)
        Me.pnlControls1.Controls.Add(Me.labTuning15)
        Me.pnlControls1.Controls.Add(Me.nupdResuscitateAfterLowDLRate)
        Me.pnlControls1.Controls.Add(Me.labTuning16)
        Me.pnlControls1.Controls.Add(Me.nupdLowDownloadRate)
        Me.pnlControls1.Controls.Add(Me.labTuning14)
        Me.pnlControls1.Controls.Add(Me.labLowUploadRate2)
        Me.pnlControls1.Controls.Add(Me.labTuning12)
        Me.pnlControls1.Controls.Add(Me.nupdStopSeedingAfterLowULRate)
        Me.pnlControls1.Controls.Add(Me.labTuning13)
        Me.pnlControls1.Controls.Add(Me.nupdLowUploadRate)
        Me.pnlControls1.Controls.Add(Me.labTuning11)
        Me.pnlControls1.Controls.Add(Me.Label3)
        Me.pnlControls1.Controls.Add(Me.Label1)
        Me.pnlControls1.Controls.Add(Me.llRemoveUPnP)
        Me.pnlControls1.Controls.Add(Me.labTuning7)
        Me.pnlControls1.Controls.Add(Me.Label2)
        Me.pnlControls1.Controls.Add(Me.labStopSeedingRatio)
        Me.pnlControls1.Controls.Add(Me.nupdStopSeedingRatio)
        Me.pnlControls1.Controls.Add(Me.llStayAwakeSeeding)
        Me.pnlControls1.Controls.Add(Me.labTuning9)
        Me.pnlControls1.Controls.Add(Me.llStayAwakeDownloading)
        Me.pnlControls1.Controls.Add(Me.labTuning8)
        Me.pnlControls1.Controls.Add(Me.llUPnP)
        Me.pnlControls1.Controls.Add(Me.labTuning6)
        Me.pnlControls1.Controls.Add(Me.nupdMaxDLRate)
        Me.pnlControls1.Controls.Add(Me.labTuning5)
        Me.pnlControls1.Controls.Add(Me.nupdPort)
        Me.pnlControls1.Controls.Add(Me.labTuning4)
        Me.pnlControls1.Controls.Add(Me.nupdMaxULRate)
        Me.pnlControls1.Controls.Add(Me.labTuning3)
        Me.pnlControls1.Location = New System.Drawing.Point(0, 37)
        Me.pnlControls1.Name = "pnlControls1"
        Me.pnlControls1.Size = New System.Drawing.Size(605, 335)
        Me.pnlControls1.TabIndex = 2
        '
        'labTuning10
        '
        Me.labTuning10.BackColor = System.Drawing.Color.Red
        Me.labTuning10.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning10.ForeColor = System.Drawing.Color.White
        Me.labTuning10.Location = New System.Drawing.Point(140, 392)
        Me.labTuning10.Name = "labTuning10"
        Me.labTuning10.Size = New System.Drawing.Size(435, 23)
        Me.labTuning10.TabIndex = 32
        Me.labTuning10.Text = "Less than 100% is unsociable"
        Me.labTuning10.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.labTuning10.Visible = False
        '
        'labLowDownloadRate2
        '
        Me.labLowDownloadRate2.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labLowDownloadRate2.ForeColor = System.Drawing.Color.White
        Me.labLowDownloadRate2.Location = New System.Drawing.Point(99, 672)
        Me.labLowDownloadRate2.Name = "labLowDownloadRate2"
        Me.labLowDownloadRate2.Size = New System.Drawing.Size(132, 26)
        Me.labLowDownloadRate2.TabIndex = 30
        Me.labLowDownloadRate2.Text = "b/s"
        '
        'labTuning15
        '
        Me.labTuning15.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning15.ForeColor = System.Drawing.Color.Yellow
        Me.labTuning15.Location = New System.Drawing.Point(99, 602)
        Me.labTuning15.Name = "labTuning15"
        Me.labTuning15.Size = New System.Drawing.Size(472, 26)
        Me.labTuning15.TabIndex = 27
        Me.labTuning15.Text = "ticks at low download rate"
        '
        'nupdResuscitateAfterLowDLRate
        '
        Me.nupdResuscitateAfterLowDLRate.BackColor = System.Drawing.Color.Black
        Me.nupdResuscitateAfterLowDLRate.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nupdResuscitateAfterLowDLRate.ForeColor = System.Drawing.Color.White
        Me.nupdResuscitateAfterLowDLRate.Location = New System.Drawing.Point(9, 600)
        Me.nupdResuscitateAfterLowDLRate.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nupdResuscitateAfterLowDLRate.Name = "nupdResuscitateAfterLowDLRate"
        Me.nupdResuscitateAfterLowDLRate.Size = New System.Drawing.Size(84, 31)
        Me.nupdResuscitateAfterLowDLRate.TabIndex = 26
        Me.nupdResuscitateAfterLowDLRate.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'labTuning16
        '
        Me.labTuning16.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning16.ForeColor = System.Drawing.Color.Yellow
        Me.labTuning16.Location = New System.Drawing.Point(1, 642)
        Me.labTuning16.Name = "labTuning16"
        Me.labTuning16.Size = New System.Drawing.Size(580, 26)
        Me.labTuning16.TabIndex = 28
        Me.labTuning16.Text = "Low download rate is..."
        '
        'nupdLowDownloadRate
        '
        Me.nupdLowDownloadRate.BackColor = System.Drawing.Color.Black
        Me.nupdLowDownloadRate.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nupdLowDownloadRate.ForeColor = System.Drawing.Color.White
        Me.nupdLowDownloadRate.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nupdLowDownloadRate.Location = New System.Drawing.Point(9, 670)
        Me.nupdLowDownloadRate.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nupdLowDownloadRate.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nupdLowDownloadRate.Name = "nupdLowDownloadRate"
        Me.nupdLowDownloadRate.Size = New System.Drawing.Size(84, 31)
        Me.nupdLowDownloadRate.TabIndex = 29
        Me.nupdLowDownloadRate.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'labTuning14
        '
        Me.labTuning14.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning14.ForeColor = System.Drawing.Color.Yellow
        Me.labTuning14.Location = New System.Drawing.Point(1, 572)
        Me.labTuning14.Name = "labTuning14"
        Me.labTuning14.Size = New System.Drawing.Size(580, 26)
        Me.labTuning14.TabIndex = 25
        Me.labTuning14.Text = "Automatically resuscitate after..."
        '
        'labLowUploadRate2
        '
        Me.labLowUploadRate2.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labLowUploadRate2.ForeColor = System.Drawing.Color.White
        Me.labLowUploadRate2.Location = New System.Drawing.Point(99, 532)
        Me.labLowUploadRate2.Name = "labLowUploadRate2"
        Me.labLowUploadRate2.Size = New System.Drawing.Size(132, 26)
        Me.labLowUploadRate2.TabIndex = 24
        Me.labLowUploadRate2.Text = "b/s"
        '
        'labTuning12
        '
        Me.labTuning12.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning12.ForeColor = System.Drawing.Color.Yellow
        Me.labTuning12.Location = New System.Drawing.Point(99, 462)
        Me.labTuning12.Name = "labTuning12"
        Me.labTuning12.Size = New System.Drawing.Size(472, 26)
        Me.labTuning12.TabIndex = 21
        Me.labTuning12.Text = "ticks at low upload rate"
        '
        'nupdStopSeedingAfterLowULRate
        '
        Me.nupdStopSeedingAfterLowULRate.BackColor = System.Drawing.Color.Black
        Me.nupdStopSeedingAfterLowULRate.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nupdStopSeedingAfterLowULRate.ForeColor = System.Drawing.Color.White
        Me.nupdStopSeedingAfterLowULRate.Location = New System.Drawing.Point(9, 460)
        Me.nupdStopSeedingAfterLowULRate.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nupdStopSeedingAfterLowULRate.Name = "nupdStopSeedingAfterLowULRate"
        Me.nupdStopSeedingAfterLowULRate.Size = New System.Drawing.Size(84, 31)
        Me.nupdStopSeedingAfterLowULRate.TabIndex = 20
        '
        'labTuning13
        '
        Me.labTuning13.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning13.ForeColor = System.Drawing.Color.Yellow
        Me.labTuning13.Location = New System.Drawing.Point(1, 502)
        Me.labTuning13.Name = "labTuning13"
        Me.labTuning13.Size = New System.Drawing.Size(580, 26)
        Me.labTuning13.TabIndex = 22
        Me.labTuning13.Text = "Low upload rate is..."
        '
        'nupdLowUploadRate
        '
        Me.nupdLowUploadRate.BackColor = System.Drawing.Color.Black
        Me.nupdLowUploadRate.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nupdLowUploadRate.ForeColor = System.Drawing.Color.White
        Me.nupdLowUploadRate.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nupdLowUploadRate.Location = New System.Drawing.Point(9, 530)
        Me.nupdLowUploadRate.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nupdLowUploadRate.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nupdLowUploadRate.Name = "nupdLowUploadRate"
        Me.nupdLowUploadRate.Size = New System.Drawing.Size(84, 31)
        Me.nupdLowUploadRate.TabIndex = 23
        Me.nupdLowUploadRate.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'labTuning11
        '
        Me.labTuning11.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning11.ForeColor = System.Drawing.Color.Yellow
        Me.labTuning11.Location = New System.Drawing.Point(1, 432)
        Me.labTuning11.Name = "labTuning11"
        Me.labTuning11.Size = New System.Drawing.Size(580, 26)
        Me.labTuning11.TabIndex = 19
        Me.labTuning11.Text = "Stop seeding after..."
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(99, 112)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(132, 26)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Kb/s"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(99, 42)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(132, 26)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Kb/s"
        '
        'llRemoveUPnP
        '
        Me.llRemoveUPnP.ActiveLinkColor = System.Drawing.Color.White
        Me.llRemoveUPnP.AutoSize = True
        Me.llRemoveUPnP.DisabledLinkColor = System.Drawing.Color.White
        Me.llRemoveUPnP.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llRemoveUPnP.ForeColor = System.Drawing.Color.White
        Me.llRemoveUPnP.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.llRemoveUPnP.LinkColor = System.Drawing.Color.White
        Me.llRemoveUPnP.Location = New System.Drawing.Point(3, 257)
        Me.llRemoveUPnP.Name = "llRemoveUPnP"
        Me.llRemoveUPnP.Size = New System.Drawing.Size(50, 25)
        Me.llRemoveUPnP.TabIndex = 10
        Me.llRemoveUPnP.TabStop = True
        Me.llRemoveUPnP.Text = "Yes"
        Me.llRemoveUPnP.VisitedLinkColor = System.Drawing.Color.White
        '
        'labTuning7
        '
        Me.labTuning7.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning7.ForeColor = System.Drawing.Color.Yellow
        Me.labTuning7.Location = New System.Drawing.Point(61, 257)
        Me.labTuning7.Name = "labTuning7"
        Me.labTuning7.Size = New System.Drawing.Size(521, 26)
        Me.labTuning7.TabIndex = 11
        Me.labTuning7.Text = "Remove UPnP connection at the end"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(99, 392)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 26)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "%"
        '
        'labStopSeedingRatio
        '
        Me.labStopSeedingRatio.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labStopSeedingRatio.ForeColor = System.Drawing.Color.Yellow
        Me.labStopSeedingRatio.Location = New System.Drawing.Point(1, 362)
        Me.labStopSeedingRatio.Name = "labStopSeedingRatio"
        Me.labStopSeedingRatio.Size = New System.Drawing.Size(578, 26)
        Me.labStopSeedingRatio.TabIndex = 16
        Me.labStopSeedingRatio.Text = "Stop seeding at share ratio..."
        '
        'nupdStopSeedingRatio
        '
        Me.nupdStopSeedingRatio.BackColor = System.Drawing.Color.Black
        Me.nupdStopSeedingRatio.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nupdStopSeedingRatio.ForeColor = System.Drawing.Color.White
        Me.nupdStopSeedingRatio.Location = New System.Drawing.Point(9, 390)
        Me.nupdStopSeedingRatio.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nupdStopSeedingRatio.Minimum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.nupdStopSeedingRatio.Name = "nupdStopSeedingRatio"
        Me.nupdStopSeedingRatio.Size = New System.Drawing.Size(84, 31)
        Me.nupdStopSeedingRatio.TabIndex = 17
        Me.nupdStopSeedingRatio.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'llStayAwakeSeeding
        '
        Me.llStayAwakeSeeding.ActiveLinkColor = System.Drawing.Color.White
        Me.llStayAwakeSeeding.AutoSize = True
        Me.llStayAwakeSeeding.DisabledLinkColor = System.Drawing.Color.White
        Me.llStayAwakeSeeding.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llStayAwakeSeeding.ForeColor = System.Drawing.Color.White
        Me.llStayAwakeSeeding.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.llStayAwakeSeeding.LinkColor = System.Drawing.Color.White
        Me.llStayAwakeSeeding.Location = New System.Drawing.Point(3, 327)
        Me.llStayAwakeSeeding.Name = "llStayAwakeSeeding"
        Me.llStayAwakeSeeding.Size = New System.Drawing.Size(50, 25)
        Me.llStayAwakeSeeding.TabIndex = 14
        Me.llStayAwakeSeeding.TabStop = True
        Me.llStayAwakeSeeding.Text = "Yes"
        Me.llStayAwakeSeeding.VisitedLinkColor = System.Drawing.Color.White
        '
        'labTuning9
        '
        Me.labTuning9.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning9.ForeColor = System.Drawing.Color.Yellow
        Me.labTuning9.Location = New System.Drawing.Point(61, 327)
        Me.labTuning9.Name = "labTuning9"
        Me.labTuning9.Size = New System.Drawing.Size(521, 26)
        Me.labTuning9.TabIndex = 15
        Me.labTuning9.Text = "Stay awake while seeding"
        '
        'llStayAwakeDownloading
        '
        Me.llStayAwakeDownloading.ActiveLinkColor = System.Drawing.Color.White
        Me.llStayAwakeDownloading.AutoSize = True
        Me.llStayAwakeDownloading.DisabledLinkColor = System.Drawing.Color.White
        Me.llStayAwakeDownloading.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llStayAwakeDownloading.ForeColor = System.Drawing.Color.White
        Me.llStayAwakeDownloading.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.llStayAwakeDownloading.LinkColor = System.Drawing.Color.White
        Me.llStayAwakeDownloading.Location = New System.Drawing.Point(3, 292)
        Me.llStayAwakeDownloading.Name = "llStayAwakeDownloading"
        Me.llStayAwakeDownloading.Size = New System.Drawing.Size(50, 25)
        Me.llStayAwakeDownloading.TabIndex = 12
        Me.llStayAwakeDownloading.TabStop = True
        Me.llStayAwakeDownloading.Text = "Yes"
        Me.llStayAwakeDownloading.VisitedLinkColor = System.Drawing.Color.White
        '
        'labTuning8
        '
        Me.labTuning8.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning8.ForeColor = System.Drawing.Color.Yellow
        Me.labTuning8.Location = New System.Drawing.Point(61, 292)
        Me.labTuning8.Name = "labTuning8"
        Me.labTuning8.Size = New System.Drawing.Size(521, 26)
        Me.labTuning8.TabIndex = 13
        Me.labTuning8.Text = "Stay awake while downloading"
        '
        'llUPnP
        '
        Me.llUPnP.ActiveLinkColor = System.Drawing.Color.White
        Me.llUPnP.AutoSize = True
        Me.llUPnP.DisabledLinkColor = System.Drawing.Color.White
        Me.llUPnP.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llUPnP.ForeColor = System.Drawing.Color.White
        Me.llUPnP.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.llUPnP.LinkColor = System.Drawing.Color.White
        Me.llUPnP.Location = New System.Drawing.Point(3, 222)
        Me.llUPnP.Name = "llUPnP"
        Me.llUPnP.Size = New System.Drawing.Size(50, 25)
        Me.llUPnP.TabIndex = 8
        Me.llUPnP.TabStop = True
        Me.llUPnP.Text = "Yes"
        Me.llUPnP.VisitedLinkColor = System.Drawing.Color.White
        '
        'labTuning6
        '
        Me.labTuning6.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning6.ForeColor = System.Drawing.Color.Yellow
        Me.labTuning6.Location = New System.Drawing.Point(61, 222)
        Me.labTuning6.Name = "labTuning6"
        Me.labTuning6.Size = New System.Drawing.Size(521, 26)
        Me.labTuning6.TabIndex = 9
        Me.labTuning6.Text = "Use Universal Plug 'n Play"
        '
        'nupdMaxDLRate
        '
        Me.nupdMaxDLRate.BackColor = System.Drawing.Color.Black
        Me.nupdMaxDLRate.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nupdMaxDLRate.ForeColor = System.Drawing.Color.White
        Me.nupdMaxDLRate.Location = New System.Drawing.Point(9, 40)
        Me.nupdMaxDLRate.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.nupdMaxDLRate.Name = "nupdMaxDLRate"
        Me.nupdMaxDLRate.Size = New System.Drawing.Size(84, 31)
        Me.nupdMaxDLRate.TabIndex = 1
        '
        'labTuning5
        '
        Me.labTuning5.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning5.ForeColor = System.Drawing.Color.Yellow
        Me.labTuning5.Location = New System.Drawing.Point(1, 152)
        Me.labTuning5.Name = "labTuning5"
        Me.labTuning5.Size = New System.Drawing.Size(580, 26)
        Me.labTuning5.TabIndex = 6
        Me.labTuning5.Text = "BitTorrent port number..."
        '
        'nupdPort
        '
        Me.nupdPort.BackColor = System.Drawing.Color.Black
        Me.nupdPort.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nupdPort.ForeColor = System.Drawing.Color.White
        Me.nupdPort.Location = New System.Drawing.Point(9, 180)
        Me.nupdPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.nupdPort.Minimum = New Decimal(New Integer() {6000, 0, 0, 0})
        Me.nupdPort.Name = "nupdPort"
        Me.nupdPort.Size = New System.Drawing.Size(84, 31)
        Me.nupdPort.TabIndex = 7
        Me.nupdPort.Value = New Decimal(New Integer() {6000, 0, 0, 0})
        '
        'labTuning4
        '
        Me.labTuning4.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning4.ForeColor = System.Drawing.Color.Yellow
        Me.labTuning4.Location = New System.Drawing.Point(1, 82)
        Me.labTuning4.Name = "labTuning4"
        Me.labTuning4.Size = New System.Drawing.Size(580, 26)
        Me.labTuning4.TabIndex = 3
        Me.labTuning4.Text = "Maximum upload rate..."
        '
        'nupdMaxULRate
        '
        Me.nupdMaxULRate.BackColor = System.Drawing.Color.Black
        Me.nupdMaxULRate.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nupdMaxULRate.ForeColor = System.Drawing.Color.White
        Me.nupdMaxULRate.Location = New System.Drawing.Point(9, 110)
        Me.nupdMaxULRate.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.nupdMaxULRate.Name = "nupdMaxULRate"
        Me.nupdMaxULRate.Size = New System.Drawing.Size(84, 31)
        Me.nupdMaxULRate.TabIndex = 4
        '
        'labTuning3
        '
        Me.labTuning3.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning3.ForeColor = System.Drawing.Color.Yellow
        Me.labTuning3.Location = New System.Drawing.Point(1, 12)
        Me.labTuning3.Name = "labTuning3"
        Me.labTuning3.Size = New System.Drawing.Size(580, 26)
        Me.labTuning3.TabIndex = 0
        Me.labTuning3.Text = "Maximum download rate..."
        '
        'pnlControls2
        '
        Me.pnlControls2.AutoScroll = True
        Me.pnlControls2.Controls.Add(Me.Label12)
        Me.pnlControls2.Controls.Add(Me.nupdBandwidthShareFactor3)
        Me.pnlControls2.Controls.Add(Me.Label11)
        Me.pnlControls2.Controls.Add(Me.nupdBandwidthShareFactor2)
        Me.pnlControls2.Controls.Add(Me.Label10)
        Me.pnlControls2.Controls.Add(Me.labTuning27)
        Me.pnlControls2.Controls.Add(Me.nupdBandwidthShareFactor1)
        Me.pnlControls2.Controls.Add(Me.labTuning26)
        Me.pnlControls2.Controls.Add(Me.nupdMaximumConnections)
        Me.pnlControls2.Controls.Add(Me.labTuning25)
        Me.pnlControls2.Controls.Add(Me.nupdNumberOfUploadSlots)
        Me.pnlControls2.Controls.Add(Me.labTuning24)
        Me.pnlControls2.Controls.Add(Me.labTuning23)
        Me.pnlControls2.Controls.Add(Me.nupdLogProgressInterval)
        Me.pnlControls2.Controls.Add(Me.llIsLogging)
        Me.pnlControls2.Controls.Add(Me.labTuning22)
        Me.pnlControls2.Controls.Add(Me.labTuning21)
        Me.pnlControls2.Controls.Add(Me.labTuning20)
        Me.pnlControls2.Controls.Add(Me.nupdSaveProgressInterval)
        Me.pnlControls2.Controls.Add(Me.labTuning19)
        Me.pnlControls2.Controls.Add(Me.labTuning18)
        Me.pnlControls2.Controls.Add(Me.nupdDisplayUpdateInterval)
        Me.pnlControls2.Controls.Add(Me.labTuning17)
        Me.pnlControls2.Controls.Add(Me.nupdMaximumConcurrentDownloads)
        Me.pnlControls2.Location = New System.Drawing.Point(0, 37)
        Me.pnlControls2.Name = "pnlControls2"
        Me.pnlControls2.Size = New System.Drawing.Size(605, 335)
        Me.pnlControls2.TabIndex = 1
        Me.pnlControls2.Visible = False
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.Color.White
        Me.Label12.Location = New System.Drawing.Point(417, 497)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(33, 26)
        Me.Label12.TabIndex = 23
        Me.Label12.Text = "%"
        '
        'nupdBandwidthShareFactor3
        '
        Me.nupdBandwidthShareFactor3.BackColor = System.Drawing.Color.Black
        Me.nupdBandwidthShareFactor3.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nupdBandwidthShareFactor3.ForeColor = System.Drawing.Color.White
        Me.nupdBandwidthShareFactor3.Location = New System.Drawing.Point(319, 495)
        Me.nupdBandwidthShareFactor3.Name = "nupdBandwidthShareFactor3"
        Me.nupdBandwidthShareFactor3.Size = New System.Drawing.Size(84, 31)
        Me.nupdBandwidthShareFactor3.TabIndex = 22
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.Color.White
        Me.Label11.Location = New System.Drawing.Point(262, 497)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(33, 26)
        Me.Label11.TabIndex = 21
        Me.Label11.Text = "%"
        '
        'nupdBandwidthShareFactor2
        '
        Me.nupdBandwidthShareFactor2.BackColor = System.Drawing.Color.Black
        Me.nupdBandwidthShareFactor2.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nupdBandwidthShareFactor2.ForeColor = System.Drawing.Color.White
        Me.nupdBandwidthShareFactor2.Location = New System.Drawing.Point(164, 495)
        Me.nupdBandwidthShareFactor2.Name = "nupdBandwidthShareFactor2"
        Me.nupdBandwidthShareFactor2.Size = New System.Drawing.Size(84, 31)
        Me.nupdBandwidthShareFactor2.TabIndex = 20
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.White
        Me.Label10.Location = New System.Drawing.Point(107, 495)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(33, 26)
        Me.Label10.TabIndex = 19
        Me.Label10.Text = "%"
        '
        'labTuning27
        '
        Me.labTuning27.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning27.ForeColor = System.Drawing.Color.Yellow
        Me.labTuning27.Location = New System.Drawing.Point(1, 465)
        Me.labTuning27.Name = "labTuning27"
        Me.labTuning27.Size = New System.Drawing.Size(580, 26)
        Me.labTuning27.TabIndex = 17
        Me.labTuning27.Text = "Bandwidth share factors..."
        '
        'nupdBandwidthShareFactor1
        '
        Me.nupdBandwidthShareFactor1.BackColor = System.Drawing.Color.Black
        Me.nupdBandwidthShareFactor1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nupdBandwidthShareFactor1.ForeColor = System.Drawing.Color.White
        Me.nupdBandwidthShareFactor1.Location = New System.Drawing.Point(9, 493)
        Me.nupdBandwidthShareFactor1.Name = "nupdBandwidthShareFactor1"
        Me.nupdBandwidthShareFactor1.Size = New System.Drawing.Size(84, 31)
        Me.nupdBandwidthShareFactor1.TabIndex = 18
        '
        'labTuning26
        '
        Me.labTuning26.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning26.ForeColor = System.Drawing.Color.Yellow
        Me.labTuning26.Location = New System.Drawing.Point(1, 395)
        Me.labTuning26.Name = "labTuning26"
        Me.labTuning26.Size = New System.Drawing.Size(580, 26)
        Me.labTuning26.TabIndex = 15
        Me.labTuning26.Text = "Maximum connections per torrent..."
        '
        'nupdMaximumConnections
        '
        Me.nupdMaximumConnections.BackColor = System.Drawing.Color.Black
        Me.nupdMaximumConnections.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nupdMaximumConnections.ForeColor = System.Drawing.Color.White
        Me.nupdMaximumConnections.Location = New System.Drawing.Point(9, 423)
        Me.nupdMaximumConnections.Maximum = New Decimal(New Integer() {150, 0, 0, 0})
        Me.nupdMaximumConnections.Minimum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.nupdMaximumConnections.Name = "nupdMaximumConnections"
        Me.nupdMaximumConnections.Size = New System.Drawing.Size(84, 31)
        Me.nupdMaximumConnections.TabIndex = 16
        Me.nupdMaximumConnections.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'labTuning25
        '
        Me.labTuning25.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning25.ForeColor = System.Drawing.Color.Yellow
        Me.labTuning25.Location = New System.Drawing.Point(1, 325)
        Me.labTuning25.Name = "labTuning25"
        Me.labTuning25.Size = New System.Drawing.Size(580, 26)
        Me.labTuning25.TabIndex = 13
        Me.labTuning25.Text = "Maximum concurrent uploads per torrent..."
        '
        'nupdNumberOfUploadSlots
        '
        Me.nupdNumberOfUploadSlots.BackColor = System.Drawing.Color.Black
        Me.nupdNumberOfUploadSlots.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nupdNumberOfUploadSlots.ForeColor = System.Drawing.Color.White
        Me.nupdNumberOfUploadSlots.Location = New System.Drawing.Point(9, 353)
        Me.nupdNumberOfUploadSlots.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.nupdNumberOfUploadSlots.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nupdNumberOfUploadSlots.Name = "nupdNumberOfUploadSlots"
        Me.nupdNumberOfUploadSlots.Size = New System.Drawing.Size(84, 31)
        Me.nupdNumberOfUploadSlots.TabIndex = 14
        Me.nupdNumberOfUploadSlots.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'labTuning24
        '
        Me.labTuning24.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning24.ForeColor = System.Drawing.Color.White
        Me.labTuning24.Location = New System.Drawing.Point(99, 285)
        Me.labTuning24.Name = "labTuning24"
        Me.labTuning24.Size = New System.Drawing.Size(465, 26)
        Me.labTuning24.TabIndex = 12
        Me.labTuning24.Text = "ticks"
        '
        'labTuning23
        '
        Me.labTuning23.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning23.ForeColor = System.Drawing.Color.Yellow
        Me.labTuning23.Location = New System.Drawing.Point(1, 255)
        Me.labTuning23.Name = "labTuning23"
        Me.labTuning23.Size = New System.Drawing.Size(580, 26)
        Me.labTuning23.TabIndex = 10
        Me.labTuning23.Text = "Update the log every..."
        '
        'nupdLogProgressInterval
        '
        Me.nupdLogProgressInterval.BackColor = System.Drawing.Color.Black
        Me.nupdLogProgressInterval.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nupdLogProgressInterval.ForeColor = System.Drawing.Color.White
        Me.nupdLogProgressInterval.Location = New System.Drawing.Point(9, 283)
        Me.nupdLogProgressInterval.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.nupdLogProgressInterval.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nupdLogProgressInterval.Name = "nupdLogProgressInterval"
        Me.nupdLogProgressInterval.Size = New System.Drawing.Size(84, 31)
        Me.nupdLogProgressInterval.TabIndex = 11
        Me.nupdLogProgressInterval.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'llIsLogging
        '
        Me.llIsLogging.ActiveLinkColor = System.Drawing.Color.White
        Me.llIsLogging.AutoSize = True
        Me.llIsLogging.DisabledLinkColor = System.Drawing.Color.White
        Me.llIsLogging.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llIsLogging.ForeColor = System.Drawing.Color.White
        Me.llIsLogging.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.llIsLogging.LinkColor = System.Drawing.Color.White
        Me.llIsLogging.Location = New System.Drawing.Point(3, 220)
        Me.llIsLogging.Name = "llIsLogging"
        Me.llIsLogging.Size = New System.Drawing.Size(50, 25)
        Me.llIsLogging.TabIndex = 8
        Me.llIsLogging.TabStop = True
        Me.llIsLogging.Text = "Yes"
        Me.llIsLogging.VisitedLinkColor = System.Drawing.Color.White
        '
        'labTuning22
        '
        Me.labTuning22.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning22.ForeColor = System.Drawing.Color.Yellow
        Me.labTuning22.Location = New System.Drawing.Point(54, 220)
        Me.labTuning22.Name = "labTuning22"
        Me.labTuning22.Size = New System.Drawing.Size(521, 26)
        Me.labTuning22.TabIndex = 9
        Me.labTuning22.Text = "Keep a log of all activity"
        '
        'labTuning21
        '
        Me.labTuning21.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning21.ForeColor = System.Drawing.Color.White
        Me.labTuning21.Location = New System.Drawing.Point(99, 182)
        Me.labTuning21.Name = "labTuning21"
        Me.labTuning21.Size = New System.Drawing.Size(465, 26)
        Me.labTuning21.TabIndex = 7
        Me.labTuning21.Text = "ticks"
        '
        'labTuning20
        '
        Me.labTuning20.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning20.ForeColor = System.Drawing.Color.Yellow
        Me.labTuning20.Location = New System.Drawing.Point(1, 152)
        Me.labTuning20.Name = "labTuning20"
        Me.labTuning20.Size = New System.Drawing.Size(580, 26)
        Me.labTuning20.TabIndex = 5
        Me.labTuning20.Text = "Save progress to disk every..."
        '
        'nupdSaveProgressInterval
        '
        Me.nupdSaveProgressInterval.BackColor = System.Drawing.Color.Black
        Me.nupdSaveProgressInterval.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nupdSaveProgressInterval.ForeColor = System.Drawing.Color.White
        Me.nupdSaveProgressInterval.Location = New System.Drawing.Point(9, 180)
        Me.nupdSaveProgressInterval.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.nupdSaveProgressInterval.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nupdSaveProgressInterval.Name = "nupdSaveProgressInterval"
        Me.nupdSaveProgressInterval.Size = New System.Drawing.Size(84, 31)
        Me.nupdSaveProgressInterval.TabIndex = 6
        Me.nupdSaveProgressInterval.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'labTuning19
        '
        Me.labTuning19.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning19.ForeColor = System.Drawing.Color.White
        Me.labTuning19.Location = New System.Drawing.Point(99, 112)
        Me.labTuning19.Name = "labTuning19"
        Me.labTuning19.Size = New System.Drawing.Size(465, 26)
        Me.labTuning19.TabIndex = 4
        Me.labTuning19.Text = "seconds = 1 'tick'"
        '
        'labTuning18
        '
        Me.labTuning18.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning18.ForeColor = System.Drawing.Color.Yellow
        Me.labTuning18.Location = New System.Drawing.Point(1, 82)
        Me.labTuning18.Name = "labTuning18"
        Me.labTuning18.Size = New System.Drawing.Size(580, 26)
        Me.labTuning18.TabIndex = 2
        Me.labTuning18.Text = "Refresh progress display every..."
        '
        'nupdDisplayUpdateInterval
        '
        Me.nupdDisplayUpdateInterval.BackColor = System.Drawing.Color.Black
        Me.nupdDisplayUpdateInterval.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nupdDisplayUpdateInterval.ForeColor = System.Drawing.Color.White
        Me.nupdDisplayUpdateInterval.Location = New System.Drawing.Point(9, 110)
        Me.nupdDisplayUpdateInterval.Maximum = New Decimal(New Integer() {120, 0, 0, 0})
        Me.nupdDisplayUpdateInterval.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nupdDisplayUpdateInterval.Name = "nupdDisplayUpdateInterval"
        Me.nupdDisplayUpdateInterval.Size = New System.Drawing.Size(84, 31)
        Me.nupdDisplayUpdateInterval.TabIndex = 3
        Me.nupdDisplayUpdateInterval.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'labTuning17
        '
        Me.labTuning17.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labTuning17.ForeColor = System.Drawing.Color.Yellow
        Me.labTuning17.Location = New System.Drawing.Point(1, 12)
        Me.labTuning17.Name = "labTuning17"
        Me.labTuning17.Size = New System.Drawing.Size(580, 26)
        Me.labTuning17.TabIndex = 0
        Me.labTuning17.Text = "Maximum concurrent downloads..."
        '
        'nupdMaximumConcurrentDownloads
        '
        Me.nupdMaximumConcurrentDownloads.BackColor = System.Drawing.Color.Black
        Me.nupdMaximumConcurrentDownloads.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nupdMaximumConcurrentDownloads.ForeColor = System.Drawing.Color.White
        Me.nupdMaximumConcurrentDownloads.Location = New System.Drawing.Point(9, 40)
        Me.nupdMaximumConcurrentDownloads.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nupdMaximumConcurrentDownloads.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nupdMaximumConcurrentDownloads.Name = "nupdMaximumConcurrentDownloads"
        Me.nupdMaximumConcurrentDownloads.Size = New System.Drawing.Size(84, 31)
        Me.nupdMaximumConcurrentDownloads.TabIndex = 1
        Me.nupdMaximumConcurrentDownloads.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Tuning
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(620, 480)
        Me.Controls.Add(Me.btnBlue)
        Me.Controls.Add(Me.btnYellow)
        Me.Controls.Add(Me.btnGreen)
        Me.Controls.Add(Me.btnRed)
        Me.Controls.Add(Me.labTuning28)
        Me.Controls.Add(Me.pnlControls2)
        Me.Controls.Add(Me.pnlControls1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Tuning"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "BitTorrent Client - Tuning"
        Me.pnlControls1.ResumeLayout(False)
        Me.pnlControls1.PerformLayout()
        CType(Me.nupdResuscitateAfterLowDLRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupdLowDownloadRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupdStopSeedingAfterLowULRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupdLowUploadRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupdStopSeedingRatio, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupdMaxDLRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupdPort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupdMaxULRate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlControls2.ResumeLayout(False)
        Me.pnlControls2.PerformLayout()
        CType(Me.nupdBandwidthShareFactor3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupdBandwidthShareFactor2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupdBandwidthShareFactor1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupdMaximumConnections, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupdNumberOfUploadSlots, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupdLogProgressInterval, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupdSaveProgressInterval, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupdDisplayUpdateInterval, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupdMaximumConcurrentDownloads, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents labTuning28 As System.Windows.Forms.Label
    Friend WithEvents btnBlue As System.Windows.Forms.Button
    Friend WithEvents btnYellow As System.Windows.Forms.Button
    Friend WithEvents btnGreen As System.Windows.Forms.Button
    Friend WithEvents btnRed As System.Windows.Forms.Button
    Friend WithEvents pnlControls1 As System.Windows.Forms.Panel
    Friend WithEvents labTuning3 As System.Windows.Forms.Label
    Friend WithEvents labTuning4 As System.Windows.Forms.Label
    Friend WithEvents nupdMaxULRate As System.Windows.Forms.NumericUpDown
    Friend WithEvents labTuning5 As System.Windows.Forms.Label
    Friend WithEvents nupdPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents labTuning6 As System.Windows.Forms.Label
    Friend WithEvents nupdMaxDLRate As System.Windows.Forms.NumericUpDown
    Friend WithEvents llUPnP As System.Windows.Forms.LinkLabel
    Friend WithEvents llStayAwakeDownloading As System.Windows.Forms.LinkLabel
    Friend WithEvents labTuning8 As System.Windows.Forms.Label
    Friend WithEvents llStayAwakeSeeding As System.Windows.Forms.LinkLabel
    Friend WithEvents labTuning9 As System.Windows.Forms.Label
    Friend WithEvents labStopSeedingRatio As System.Windows.Forms.Label
    Friend WithEvents nupdStopSeedingRatio As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents llRemoveUPnP As System.Windows.Forms.LinkLabel
    Friend WithEvents labTuning7 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents labLowUploadRate2 As System.Windows.Forms.Label
    Friend WithEvents labTuning12 As System.Windows.Forms.Label
    Friend WithEvents nupdStopSeedingAfterLowULRate As System.Windows.Forms.NumericUpDown
    Friend WithEvents labTuning13 As System.Windows.Forms.Label
    Friend WithEvents nupdLowUploadRate As System.Windows.Forms.NumericUpDown
    Friend WithEvents labTuning11 As System.Windows.Forms.Label
    Friend WithEvents labLowDownloadRate2 As System.Windows.Forms.Label
    Friend WithEvents labTuning15 As System.Windows.Forms.Label
    Friend WithEvents nupdResuscitateAfterLowDLRate As System.Windows.Forms.NumericUpDown
    Friend WithEvents labTuning16 As System.Windows.Forms.Label
    Friend WithEvents nupdLowDownloadRate As System.Windows.Forms.NumericUpDown
    Friend WithEvents labTuning14 As System.Windows.Forms.Label
    Friend WithEvents pnlControls2 As System.Windows.Forms.Panel
    Friend WithEvents labTuning17 As System.Windows.Forms.Label
    Friend WithEvents nupdMaximumConcurrentDownloads As System.Windows.Forms.NumericUpDown
    Friend WithEvents labTuning19 As System.Windows.Forms.Label
    Friend WithEvents labTuning18 As System.Windows.Forms.Label
    Friend WithEvents nupdDisplayUpdateInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents labTuning21 As System.Windows.Forms.Label
    Friend WithEvents labTuning20 As System.Windows.Forms.Label
    Friend WithEvents nupdSaveProgressInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents llIsLogging As System.Windows.Forms.LinkLabel
    Friend WithEvents labTuning22 As System.Windows.Forms.Label
    Friend WithEvents labTuning24 As System.Windows.Forms.Label
    Friend WithEvents labTuning23 As System.Windows.Forms.Label
    Friend WithEvents nupdLogProgressInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents labTuning25 As System.Windows.Forms.Label
    Friend WithEvents nupdNumberOfUploadSlots As System.Windows.Forms.NumericUpDown
    Friend WithEvents labTuning26 As System.Windows.Forms.Label
    Friend WithEvents nupdMaximumConnections As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents labTuning27 As System.Windows.Forms.Label
    Friend WithEvents nupdBandwidthShareFactor1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents nupdBandwidthShareFactor2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents nupdBandwidthShareFactor3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents MceRemote As TenFootClasses.TFComponents.MCERemote
    Friend WithEvents labTuning10 As System.Windows.Forms.Label
End Class
