<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NewAddress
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NewAddress))
        Me.btnRed = New System.Windows.Forms.Button
        Me.btnGreen = New System.Windows.Forms.Button
        Me.btnYellow = New System.Windows.Forms.Button
        Me.btnBlue = New System.Windows.Forms.Button
        Me.txtDataEntry = New System.Windows.Forms.TextBox
        Me.lab1 = New System.Windows.Forms.Label
        Me.lab2 = New System.Windows.Forms.Label
        Me.lab3 = New System.Windows.Forms.Label
        Me.lab6 = New System.Windows.Forms.Label
        Me.lab5 = New System.Windows.Forms.Label
        Me.lab4 = New System.Windows.Forms.Label
        Me.lab9 = New System.Windows.Forms.Label
        Me.lab8 = New System.Windows.Forms.Label
        Me.lab7 = New System.Windows.Forms.Label
        Me.lab0 = New System.Windows.Forms.Label
        Me.lab1T = New System.Windows.Forms.Label
        Me.lab4T = New System.Windows.Forms.Label
        Me.lab7T = New System.Windows.Forms.Label
        Me.lab2T = New System.Windows.Forms.Label
        Me.lab3T = New System.Windows.Forms.Label
        Me.lab5T = New System.Windows.Forms.Label
        Me.lab8T = New System.Windows.Forms.Label
        Me.lab0T = New System.Windows.Forms.Label
        Me.lab6T = New System.Windows.Forms.Label
        Me.lab9T = New System.Windows.Forms.Label
        Me.timerCycle = New System.Windows.Forms.Timer(Me.components)
        Me.MceRemote = New TenFootClasses.TFComponents.MCERemote(Me.components)
        Me.SuspendLayout()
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
        Me.btnRed.TabIndex = 21
        Me.btnRed.Text = "Cancel"
        Me.btnRed.UseVisualStyleBackColor = False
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
        Me.btnGreen.TabIndex = 22
        Me.btnGreen.Text = "Go"
        Me.btnGreen.UseVisualStyleBackColor = False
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
        Me.btnYellow.TabIndex = 23
        Me.btnYellow.Text = "Add as a fragment"
        Me.btnYellow.UseVisualStyleBackColor = False
        '
        'btnBlue
        '
        Me.btnBlue.BackColor = System.Drawing.Color.Blue
        Me.btnBlue.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBlue.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBlue.ForeColor = System.Drawing.Color.White
        Me.btnBlue.Location = New System.Drawing.Point(472, 358)
        Me.btnBlue.Name = "btnBlue"
        Me.btnBlue.Size = New System.Drawing.Size(140, 90)
        Me.btnBlue.TabIndex = 24
        Me.btnBlue.Text = "Use a fragment"
        Me.btnBlue.UseVisualStyleBackColor = False
        '
        'txtDataEntry
        '
        Me.txtDataEntry.BackColor = System.Drawing.Color.White
        Me.txtDataEntry.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDataEntry.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtDataEntry.Location = New System.Drawing.Point(7, 7)
        Me.txtDataEntry.Multiline = True
        Me.txtDataEntry.Name = "txtDataEntry"
        Me.txtDataEntry.Size = New System.Drawing.Size(605, 83)
        Me.txtDataEntry.TabIndex = 0
        '
        'lab1
        '
        Me.lab1.AutoSize = True
        Me.lab1.Font = New System.Drawing.Font("Microsoft Sans Serif", 30.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab1.ForeColor = System.Drawing.Color.Yellow
        Me.lab1.Location = New System.Drawing.Point(23, 110)
        Me.lab1.Name = "lab1"
        Me.lab1.Size = New System.Drawing.Size(42, 46)
        Me.lab1.TabIndex = 1
        Me.lab1.Text = "1"
        '
        'lab2
        '
        Me.lab2.AutoSize = True
        Me.lab2.Font = New System.Drawing.Font("Microsoft Sans Serif", 30.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab2.ForeColor = System.Drawing.Color.Yellow
        Me.lab2.Location = New System.Drawing.Point(217, 110)
        Me.lab2.Name = "lab2"
        Me.lab2.Size = New System.Drawing.Size(42, 46)
        Me.lab2.TabIndex = 3
        Me.lab2.Text = "2"
        '
        'lab3
        '
        Me.lab3.AutoSize = True
        Me.lab3.Font = New System.Drawing.Font("Microsoft Sans Serif", 30.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab3.ForeColor = System.Drawing.Color.Yellow
        Me.lab3.Location = New System.Drawing.Point(411, 110)
        Me.lab3.Name = "lab3"
        Me.lab3.Size = New System.Drawing.Size(42, 46)
        Me.lab3.TabIndex = 5
        Me.lab3.Text = "3"
        '
        'lab6
        '
        Me.lab6.AutoSize = True
        Me.lab6.Font = New System.Drawing.Font("Microsoft Sans Serif", 30.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab6.ForeColor = System.Drawing.Color.Yellow
        Me.lab6.Location = New System.Drawing.Point(411, 174)
        Me.lab6.Name = "lab6"
        Me.lab6.Size = New System.Drawing.Size(42, 46)
        Me.lab6.TabIndex = 11
        Me.lab6.Text = "6"
        '
        'lab5
        '
        Me.lab5.AutoSize = True
        Me.lab5.Font = New System.Drawing.Font("Microsoft Sans Serif", 30.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab5.ForeColor = System.Drawing.Color.Yellow
        Me.lab5.Location = New System.Drawing.Point(217, 174)
        Me.lab5.Name = "lab5"
        Me.lab5.Size = New System.Drawing.Size(42, 46)
        Me.lab5.TabIndex = 9
        Me.lab5.Text = "5"
        '
        'lab4
        '
        Me.lab4.AutoSize = True
        Me.lab4.Font = New System.Drawing.Font("Microsoft Sans Serif", 30.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab4.ForeColor = System.Drawing.Color.Yellow
        Me.lab4.Location = New System.Drawing.Point(23, 174)
        Me.lab4.Name = "lab4"
        Me.lab4.Size = New System.Drawing.Size(42, 46)
        Me.lab4.TabIndex = 7
        Me.lab4.Text = "4"
        '
        'lab9
        '
        Me.lab9.AutoSize = True
        Me.lab9.Font = New System.Drawing.Font("Microsoft Sans Serif", 30.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab9.ForeColor = System.Drawing.Color.Yellow
        Me.lab9.Location = New System.Drawing.Point(411, 235)
        Me.lab9.Name = "lab9"
        Me.lab9.Size = New System.Drawing.Size(42, 46)
        Me.lab9.TabIndex = 17
        Me.lab9.Text = "9"
        '
        'lab8
        '
        Me.lab8.AutoSize = True
        Me.lab8.Font = New System.Drawing.Font("Microsoft Sans Serif", 30.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab8.ForeColor = System.Drawing.Color.Yellow
        Me.lab8.Location = New System.Drawing.Point(217, 235)
        Me.lab8.Name = "lab8"
        Me.lab8.Size = New System.Drawing.Size(42, 46)
        Me.lab8.TabIndex = 15
        Me.lab8.Text = "8"
        '
        'lab7
        '
        Me.lab7.AutoSize = True
        Me.lab7.Font = New System.Drawing.Font("Microsoft Sans Serif", 30.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab7.ForeColor = System.Drawing.Color.Yellow
        Me.lab7.Location = New System.Drawing.Point(23, 235)
        Me.lab7.Name = "lab7"
        Me.lab7.Size = New System.Drawing.Size(42, 46)
        Me.lab7.TabIndex = 13
        Me.lab7.Text = "7"
        '
        'lab0
        '
        Me.lab0.AutoSize = True
        Me.lab0.Font = New System.Drawing.Font("Microsoft Sans Serif", 30.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab0.ForeColor = System.Drawing.Color.Yellow
        Me.lab0.Location = New System.Drawing.Point(217, 299)
        Me.lab0.Name = "lab0"
        Me.lab0.Size = New System.Drawing.Size(42, 46)
        Me.lab0.TabIndex = 19
        Me.lab0.Text = "0"
        '
        'lab1T
        '
        Me.lab1T.AutoSize = True
        Me.lab1T.BackColor = System.Drawing.Color.Black
        Me.lab1T.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab1T.ForeColor = System.Drawing.Color.Yellow
        Me.lab1T.Location = New System.Drawing.Point(62, 110)
        Me.lab1T.Name = "lab1T"
        Me.lab1T.Size = New System.Drawing.Size(24, 25)
        Me.lab1T.TabIndex = 2
        Me.lab1T.Text = "1"
        '
        'lab4T
        '
        Me.lab4T.AutoSize = True
        Me.lab4T.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab4T.ForeColor = System.Drawing.Color.Yellow
        Me.lab4T.Location = New System.Drawing.Point(62, 174)
        Me.lab4T.Name = "lab4T"
        Me.lab4T.Size = New System.Drawing.Size(53, 25)
        Me.lab4T.TabIndex = 8
        Me.lab4T.Text = "ghi4"
        '
        'lab7T
        '
        Me.lab7T.AutoSize = True
        Me.lab7T.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab7T.ForeColor = System.Drawing.Color.Yellow
        Me.lab7T.Location = New System.Drawing.Point(62, 235)
        Me.lab7T.Name = "lab7T"
        Me.lab7T.Size = New System.Drawing.Size(66, 25)
        Me.lab7T.TabIndex = 14
        Me.lab7T.Text = "pqrs7"
        '
        'lab2T
        '
        Me.lab2T.AutoSize = True
        Me.lab2T.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab2T.ForeColor = System.Drawing.Color.Yellow
        Me.lab2T.Location = New System.Drawing.Point(256, 110)
        Me.lab2T.Name = "lab2T"
        Me.lab2T.Size = New System.Drawing.Size(59, 25)
        Me.lab2T.TabIndex = 4
        Me.lab2T.Text = "abc2"
        '
        'lab3T
        '
        Me.lab3T.AutoSize = True
        Me.lab3T.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab3T.ForeColor = System.Drawing.Color.Yellow
        Me.lab3T.Location = New System.Drawing.Point(450, 110)
        Me.lab3T.Name = "lab3T"
        Me.lab3T.Size = New System.Drawing.Size(54, 25)
        Me.lab3T.TabIndex = 6
        Me.lab3T.Text = "def3"
        '
        'lab5T
        '
        Me.lab5T.AutoSize = True
        Me.lab5T.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab5T.ForeColor = System.Drawing.Color.Yellow
        Me.lab5T.Location = New System.Drawing.Point(256, 174)
        Me.lab5T.Name = "lab5T"
        Me.lab5T.Size = New System.Drawing.Size(45, 25)
        Me.lab5T.TabIndex = 10
        Me.lab5T.Text = "jkl5"
        '
        'lab8T
        '
        Me.lab8T.AutoSize = True
        Me.lab8T.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab8T.ForeColor = System.Drawing.Color.Yellow
        Me.lab8T.Location = New System.Drawing.Point(256, 235)
        Me.lab8T.Name = "lab8T"
        Me.lab8T.Size = New System.Drawing.Size(53, 25)
        Me.lab8T.TabIndex = 16
        Me.lab8T.Text = "tuv8"
        '
        'lab0T
        '
        Me.lab0T.AutoSize = True
        Me.lab0T.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab0T.ForeColor = System.Drawing.Color.Yellow
        Me.lab0T.Location = New System.Drawing.Point(256, 299)
        Me.lab0T.Name = "lab0T"
        Me.lab0T.Size = New System.Drawing.Size(24, 25)
        Me.lab0T.TabIndex = 20
        Me.lab0T.Text = "0"
        '
        'lab6T
        '
        Me.lab6T.AutoSize = True
        Me.lab6T.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab6T.ForeColor = System.Drawing.Color.Yellow
        Me.lab6T.Location = New System.Drawing.Point(450, 174)
        Me.lab6T.Name = "lab6T"
        Me.lab6T.Size = New System.Drawing.Size(65, 25)
        Me.lab6T.TabIndex = 12
        Me.lab6T.Text = "mno6"
        '
        'lab9T
        '
        Me.lab9T.AutoSize = True
        Me.lab9T.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab9T.ForeColor = System.Drawing.Color.Yellow
        Me.lab9T.Location = New System.Drawing.Point(450, 235)
        Me.lab9T.Name = "lab9T"
        Me.lab9T.Size = New System.Drawing.Size(72, 25)
        Me.lab9T.TabIndex = 18
        Me.lab9T.Text = "wxyz9"
        '
        'timerCycle
        '
        '
        'MceRemote
        '
        '
        'NewAddress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(620, 460)
        Me.Controls.Add(Me.lab9T)
        Me.Controls.Add(Me.lab6T)
        Me.Controls.Add(Me.lab0T)
        Me.Controls.Add(Me.lab8T)
        Me.Controls.Add(Me.lab5T)
        Me.Controls.Add(Me.lab3T)
        Me.Controls.Add(Me.lab2T)
        Me.Controls.Add(Me.lab7T)
        Me.Controls.Add(Me.lab4T)
        Me.Controls.Add(Me.lab1T)
        Me.Controls.Add(Me.lab0)
        Me.Controls.Add(Me.lab9)
        Me.Controls.Add(Me.lab8)
        Me.Controls.Add(Me.lab7)
        Me.Controls.Add(Me.lab6)
        Me.Controls.Add(Me.lab5)
        Me.Controls.Add(Me.lab4)
        Me.Controls.Add(Me.lab3)
        Me.Controls.Add(Me.lab2)
        Me.Controls.Add(Me.lab1)
        Me.Controls.Add(Me.txtDataEntry)
        Me.Controls.Add(Me.btnBlue)
        Me.Controls.Add(Me.btnYellow)
        Me.Controls.Add(Me.btnGreen)
        Me.Controls.Add(Me.btnRed)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "NewAddress"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "New address"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnRed As System.Windows.Forms.Button
    Friend WithEvents btnGreen As System.Windows.Forms.Button
    Friend WithEvents btnYellow As System.Windows.Forms.Button
    Friend WithEvents btnBlue As System.Windows.Forms.Button
    Friend WithEvents txtDataEntry As System.Windows.Forms.TextBox
    Friend WithEvents lab1 As System.Windows.Forms.Label
    Friend WithEvents lab2 As System.Windows.Forms.Label
    Friend WithEvents lab3 As System.Windows.Forms.Label
    Friend WithEvents lab6 As System.Windows.Forms.Label
    Friend WithEvents lab5 As System.Windows.Forms.Label
    Friend WithEvents lab4 As System.Windows.Forms.Label
    Friend WithEvents lab9 As System.Windows.Forms.Label
    Friend WithEvents lab8 As System.Windows.Forms.Label
    Friend WithEvents lab7 As System.Windows.Forms.Label
    Friend WithEvents lab0 As System.Windows.Forms.Label
    Friend WithEvents lab1T As System.Windows.Forms.Label
    Friend WithEvents lab4T As System.Windows.Forms.Label
    Friend WithEvents lab7T As System.Windows.Forms.Label
    Friend WithEvents lab2T As System.Windows.Forms.Label
    Friend WithEvents lab3T As System.Windows.Forms.Label
    Friend WithEvents lab5T As System.Windows.Forms.Label
    Friend WithEvents lab8T As System.Windows.Forms.Label
    Friend WithEvents lab0T As System.Windows.Forms.Label
    Friend WithEvents lab6T As System.Windows.Forms.Label
    Friend WithEvents lab9T As System.Windows.Forms.Label
    Friend WithEvents MceRemote As TenFootClasses.TFComponents.MCERemote
    Friend WithEvents timerCycle As System.Windows.Forms.Timer
End Class
