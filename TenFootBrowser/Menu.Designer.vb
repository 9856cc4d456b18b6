<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Menu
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Menu))
        Me.timerCycle = New System.Windows.Forms.Timer(Me.components)
        Me.btnGrey = New TenFootBrowser.MyButton
        Me.btnBlue1 = New TenFootBrowser.MyButton
        Me.btnYellow1 = New TenFootBrowser.MyButton
        Me.btnGreen1 = New TenFootBrowser.MyButton
        Me.btnRed1 = New TenFootBrowser.MyButton
        Me.btnBlue2 = New TenFootBrowser.MyButton
        Me.btnYellow2 = New TenFootBrowser.MyButton
        Me.btnGreen2 = New TenFootBrowser.MyButton
        Me.btnRed2 = New TenFootBrowser.MyButton
        Me.btnBlue3 = New TenFootBrowser.MyButton
        Me.btnYellow3 = New TenFootBrowser.MyButton
        Me.btnGreen3 = New TenFootBrowser.MyButton
        Me.btnRed3 = New TenFootBrowser.MyButton
        Me.btnGreen4 = New TenFootBrowser.MyButton
        Me.btnRed4 = New TenFootBrowser.MyButton
        Me.MceRemote = New TenFootClasses.TFComponents.MCERemote(Me.components)
        Me.btnYellow4 = New TenFootBrowser.MyButton
        Me.SuspendLayout()
        '
        'timerCycle
        '
        '
        'btnGrey
        '
        Me.btnGrey.BackColor = System.Drawing.Color.Gray
        Me.btnGrey.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnGrey.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGrey.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGrey.ForeColor = System.Drawing.Color.White
        Me.btnGrey.Location = New System.Drawing.Point(473, 350)
        Me.btnGrey.Name = "btnGrey"
        Me.btnGrey.Size = New System.Drawing.Size(139, 89)
        Me.btnGrey.TabIndex = 15
        Me.btnGrey.Text = "Exit menu"
        Me.btnGrey.UseVisualStyleBackColor = False
        '
        'btnBlue1
        '
        Me.btnBlue1.BackColor = System.Drawing.Color.Blue
        Me.btnBlue1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBlue1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBlue1.ForeColor = System.Drawing.Color.White
        Me.btnBlue1.Location = New System.Drawing.Point(473, 21)
        Me.btnBlue1.Name = "btnBlue1"
        Me.btnBlue1.Size = New System.Drawing.Size(140, 90)
        Me.btnBlue1.TabIndex = 3
        Me.btnBlue1.Text = "Go to address"
        Me.btnBlue1.UseVisualStyleBackColor = False
        '
        'btnYellow1
        '
        Me.btnYellow1.BackColor = System.Drawing.Color.Yellow
        Me.btnYellow1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnYellow1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnYellow1.ForeColor = System.Drawing.Color.Black
        Me.btnYellow1.Location = New System.Drawing.Point(318, 21)
        Me.btnYellow1.Name = "btnYellow1"
        Me.btnYellow1.Size = New System.Drawing.Size(140, 90)
        Me.btnYellow1.TabIndex = 2
        Me.btnYellow1.Text = "Data entry"
        Me.btnYellow1.UseVisualStyleBackColor = False
        '
        'btnGreen1
        '
        Me.btnGreen1.BackColor = System.Drawing.Color.Green
        Me.btnGreen1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGreen1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGreen1.ForeColor = System.Drawing.Color.White
        Me.btnGreen1.Location = New System.Drawing.Point(163, 21)
        Me.btnGreen1.Name = "btnGreen1"
        Me.btnGreen1.Size = New System.Drawing.Size(140, 90)
        Me.btnGreen1.TabIndex = 1
        Me.btnGreen1.Text = "Remote mouse"
        Me.btnGreen1.UseVisualStyleBackColor = False
        '
        'btnRed1
        '
        Me.btnRed1.BackColor = System.Drawing.Color.Red
        Me.btnRed1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRed1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRed1.ForeColor = System.Drawing.Color.White
        Me.btnRed1.Location = New System.Drawing.Point(8, 21)
        Me.btnRed1.Name = "btnRed1"
        Me.btnRed1.Size = New System.Drawing.Size(140, 90)
        Me.btnRed1.TabIndex = 0
        Me.btnRed1.Text = "Exit the browser"
        Me.btnRed1.UseVisualStyleBackColor = False
        '
        'btnBlue2
        '
        Me.btnBlue2.BackColor = System.Drawing.Color.LightGray
        Me.btnBlue2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBlue2.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBlue2.ForeColor = System.Drawing.Color.White
        Me.btnBlue2.Location = New System.Drawing.Point(473, 130)
        Me.btnBlue2.Name = "btnBlue2"
        Me.btnBlue2.Size = New System.Drawing.Size(140, 90)
        Me.btnBlue2.TabIndex = 7
        Me.btnBlue2.Text = "Back"
        Me.btnBlue2.UseVisualStyleBackColor = False
        '
        'btnYellow2
        '
        Me.btnYellow2.BackColor = System.Drawing.Color.LightGray
        Me.btnYellow2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnYellow2.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnYellow2.ForeColor = System.Drawing.Color.White
        Me.btnYellow2.Location = New System.Drawing.Point(318, 130)
        Me.btnYellow2.Name = "btnYellow2"
        Me.btnYellow2.Size = New System.Drawing.Size(140, 90)
        Me.btnYellow2.TabIndex = 6
        Me.btnYellow2.Text = "Home"
        Me.btnYellow2.UseVisualStyleBackColor = False
        '
        'btnGreen2
        '
        Me.btnGreen2.BackColor = System.Drawing.Color.LightGray
        Me.btnGreen2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGreen2.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGreen2.ForeColor = System.Drawing.Color.White
        Me.btnGreen2.Location = New System.Drawing.Point(163, 130)
        Me.btnGreen2.Name = "btnGreen2"
        Me.btnGreen2.Size = New System.Drawing.Size(140, 90)
        Me.btnGreen2.TabIndex = 5
        Me.btnGreen2.Text = "Refresh"
        Me.btnGreen2.UseVisualStyleBackColor = False
        '
        'btnRed2
        '
        Me.btnRed2.BackColor = System.Drawing.Color.LightGray
        Me.btnRed2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRed2.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRed2.ForeColor = System.Drawing.Color.White
        Me.btnRed2.Location = New System.Drawing.Point(8, 130)
        Me.btnRed2.Name = "btnRed2"
        Me.btnRed2.Size = New System.Drawing.Size(140, 90)
        Me.btnRed2.TabIndex = 4
        Me.btnRed2.Text = "Stop"
        Me.btnRed2.UseVisualStyleBackColor = False
        '
        'btnBlue3
        '
        Me.btnBlue3.BackColor = System.Drawing.Color.LightGray
        Me.btnBlue3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBlue3.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBlue3.ForeColor = System.Drawing.Color.White
        Me.btnBlue3.Location = New System.Drawing.Point(473, 240)
        Me.btnBlue3.Name = "btnBlue3"
        Me.btnBlue3.Size = New System.Drawing.Size(140, 90)
        Me.btnBlue3.TabIndex = 11
        Me.btnBlue3.Text = "Make this page your home"
        Me.btnBlue3.UseVisualStyleBackColor = False
        '
        'btnYellow3
        '
        Me.btnYellow3.BackColor = System.Drawing.Color.LightGray
        Me.btnYellow3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnYellow3.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnYellow3.ForeColor = System.Drawing.Color.White
        Me.btnYellow3.Location = New System.Drawing.Point(318, 240)
        Me.btnYellow3.Name = "btnYellow3"
        Me.btnYellow3.Size = New System.Drawing.Size(140, 90)
        Me.btnYellow3.TabIndex = 10
        Me.btnYellow3.Text = "Popups"
        Me.btnYellow3.UseVisualStyleBackColor = False
        '
        'btnGreen3
        '
        Me.btnGreen3.BackColor = System.Drawing.Color.LightGray
        Me.btnGreen3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGreen3.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGreen3.ForeColor = System.Drawing.Color.White
        Me.btnGreen3.Location = New System.Drawing.Point(163, 240)
        Me.btnGreen3.Name = "btnGreen3"
        Me.btnGreen3.Size = New System.Drawing.Size(140, 90)
        Me.btnGreen3.TabIndex = 9
        Me.btnGreen3.Text = "Favourites"
        Me.btnGreen3.UseVisualStyleBackColor = False
        '
        'btnRed3
        '
        Me.btnRed3.BackColor = System.Drawing.Color.LightGray
        Me.btnRed3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRed3.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRed3.ForeColor = System.Drawing.Color.White
        Me.btnRed3.Location = New System.Drawing.Point(8, 240)
        Me.btnRed3.Name = "btnRed3"
        Me.btnRed3.Size = New System.Drawing.Size(140, 90)
        Me.btnRed3.TabIndex = 8
        Me.btnRed3.Text = "History"
        Me.btnRed3.UseVisualStyleBackColor = False
        '
        'btnGreen4
        '
        Me.btnGreen4.BackColor = System.Drawing.Color.LightGray
        Me.btnGreen4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGreen4.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGreen4.ForeColor = System.Drawing.Color.White
        Me.btnGreen4.Location = New System.Drawing.Point(163, 350)
        Me.btnGreen4.Name = "btnGreen4"
        Me.btnGreen4.Size = New System.Drawing.Size(140, 90)
        Me.btnGreen4.TabIndex = 13
        Me.btnGreen4.Text = "Highlight cursor"
        Me.btnGreen4.UseVisualStyleBackColor = False
        '
        'btnRed4
        '
        Me.btnRed4.BackColor = System.Drawing.Color.LightGray
        Me.btnRed4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRed4.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRed4.ForeColor = System.Drawing.Color.White
        Me.btnRed4.Location = New System.Drawing.Point(8, 350)
        Me.btnRed4.Name = "btnRed4"
        Me.btnRed4.Size = New System.Drawing.Size(140, 90)
        Me.btnRed4.TabIndex = 12
        Me.btnRed4.Text = "Status"
        Me.btnRed4.UseVisualStyleBackColor = False
        '
        'MceRemote
        '
        '
        'btnYellow4
        '
        Me.btnYellow4.BackColor = System.Drawing.Color.LightGray
        Me.btnYellow4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnYellow4.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnYellow4.ForeColor = System.Drawing.Color.White
        Me.btnYellow4.Location = New System.Drawing.Point(318, 350)
        Me.btnYellow4.Name = "btnYellow4"
        Me.btnYellow4.Size = New System.Drawing.Size(140, 90)
        Me.btnYellow4.TabIndex = 14
        Me.btnYellow4.Text = "Minimise browser"
        Me.btnYellow4.UseVisualStyleBackColor = False
        '
        'Menu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.Black
        Me.CancelButton = Me.btnGrey
        Me.ClientSize = New System.Drawing.Size(620, 460)
        Me.Controls.Add(Me.btnYellow4)
        Me.Controls.Add(Me.btnGrey)
        Me.Controls.Add(Me.btnBlue1)
        Me.Controls.Add(Me.btnYellow1)
        Me.Controls.Add(Me.btnGreen1)
        Me.Controls.Add(Me.btnRed1)
        Me.Controls.Add(Me.btnBlue2)
        Me.Controls.Add(Me.btnYellow2)
        Me.Controls.Add(Me.btnGreen2)
        Me.Controls.Add(Me.btnRed2)
        Me.Controls.Add(Me.btnBlue3)
        Me.Controls.Add(Me.btnYellow3)
        Me.Controls.Add(Me.btnGreen3)
        Me.Controls.Add(Me.btnRed3)
        Me.Controls.Add(Me.btnGreen4)
        Me.Controls.Add(Me.btnRed4)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "Menu"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Menu"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnRed4 As TenFootBrowser.MyButton
    Friend WithEvents btnGreen4 As TenFootBrowser.MyButton
    Friend WithEvents MceRemote As TenFootClasses.TFComponents.MCERemote
    Friend WithEvents timerCycle As System.Windows.Forms.Timer
    Friend WithEvents btnBlue3 As TenFootBrowser.MyButton
    Friend WithEvents btnYellow3 As TenFootBrowser.MyButton
    Friend WithEvents btnGreen3 As TenFootBrowser.MyButton
    Friend WithEvents btnRed3 As TenFootBrowser.MyButton
    Friend WithEvents btnBlue2 As TenFootBrowser.MyButton
    Friend WithEvents btnYellow2 As TenFootBrowser.MyButton
    Friend WithEvents btnGreen2 As TenFootBrowser.MyButton
    Friend WithEvents btnRed2 As TenFootBrowser.MyButton
    Friend WithEvents btnBlue1 As TenFootBrowser.MyButton
    Friend WithEvents btnYellow1 As TenFootBrowser.MyButton
    Friend WithEvents btnGreen1 As TenFootBrowser.MyButton
    Friend WithEvents btnRed1 As TenFootBrowser.MyButton
    Friend WithEvents btnGrey As TenFootBrowser.MyButton
    Friend WithEvents btnYellow4 As TenFootBrowser.MyButton
End Class
