Public Class RemoteMouse
    Dim pointsToMove As Integer

#Region "Properties"

    Private mNewMousePosition As System.Drawing.Point

    Public Property NewMousePosition() As System.Drawing.Point
        Get
            Return mNewMousePosition
        End Get
        Set(ByVal value As System.Drawing.Point)
            mNewMousePosition = value
        End Set
    End Property

    ''' <summary>
    ''' Stays 0 unless LeftClick (2) or RightClick (8) runs, so 0 means the form closed without a
    ''' click choice.
    ''' </summary>
    Private mButtonClicked As Integer = 0

    Public ReadOnly Property ButtonClicked() As Integer
        Get
            Return mButtonClicked
        End Get
    End Property

    ''' <summary>
    ''' Matches the designer's 83x83 client size. Load applies it to both Width and Height, so the
    ''' highlight is always square.
    ''' </summary>
    Private mNewSize As Integer = 83
    ''' <summary>
    ''' Gets or sets the size (diameter) of the highlight
    ''' </summary>
    Public Property NewSize() As Integer
        Get
            Return mNewSize
        End Get
        Set(ByVal value As Integer)
            mNewSize = value
        End Set
    End Property

#End Region

#Region "Code To Direct The Mouse Cursor"

    Private Sub RemoteMouse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pictureArrows.Click, Me.Click
        ' A mouse click on the form or picture records the position but leaves ButtonClicked
        ' unchanged.
        UpdateMousePosition()
        Me.Close()
    End Sub

    Private Sub RemoteMouse_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' User can move around and/or select form with arrow keys/enter
        Select Case e.KeyCode
            Case Keys.Up
                ' Point UP, we check to see if second half of circle off screen, and if so wrap to bottom edge appropriately
                Me.Top = Me.Top - pointsToMove
                ' Wraps once the centre passes the top edge, putting the centre on the bottom
                ' edge. With NewSize 80 and a 1080-high working area, Top becomes 1040.
                If Me.Top + (Me.Height / 2) < 0 Then
                    Me.Top = System.Windows.Forms.Screen.GetWorkingArea(Me).Height - (Me.Height / 2)
                End If
                e.SuppressKeyPress = True
            Case Keys.Down
                ' Point DOWN, we check to see if second half of circle off screen, and if so wrap to top edge appropriately
                Me.Top = Me.Top + pointsToMove
                ' Mirror of Up: in that example, a Top past 1040 becomes -40, so the centre sits
                ' on the top edge.
                If Me.Top > CInt(System.Windows.Forms.Screen.GetWorkingArea(Me).Height - (Me.Height / 2)) Then
                    Me.Top = 0 - CInt(Me.Height / 2)
                End If
                e.SuppressKeyPress = True
            Case Keys.Left
                ' Point LEFT, we check to see if the second half of circle off side of screen, and if so wrap to right edge appropriately
                Me.Left = Me.Left - pointsToMove
                ' Same centre rule horizontally, using the working area's width.
                If Me.Left + (Me.Width / 2) < 0 Then
                    Me.Left = System.Windows.Forms.Screen.GetWorkingArea(Me).Width - (Me.Width / 2)
                End If
                e.SuppressKeyPress = True
            Case Keys.Right
                ' Point RIGHT, we check to see if second half of circle off screen, and if so wrap to left edge appropriately
                Me.Left = Me.Left + pointsToMove
                If Me.Left > CInt(System.Windows.Forms.Screen.GetWorkingArea(Me).Width - (Me.Width / 2)) Then
                    Me.Left = 0 - CInt(Me.Width / 2)
                End If
                e.SuppressKeyPress = True
            Case Keys.Enter
                LeftClick()
                e.SuppressKeyPress = True
            ' Any other key records the position and closes without setting ButtonClicked.
            Case Else
                UpdateMousePosition()
                Me.Close()
                e.SuppressKeyPress = True
        End Select
    End Sub

    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        ' When the handler returns True the message counts as consumed and the base form never
        ' sees it.
        If Not MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") Then
            MyBase.WndProc(msg)
        End If
    End Sub

    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed
        Select Case actionToTake
            Case "ZoomIn"
                RightClick()
            Case "ZoomOut"
                LeftClick()
        End Select

        ' Reached for every button, so names other than ZoomIn and ZoomOut still close the form
        ' without a click choice.
        UpdateMousePosition()
        Me.Close()
    End Sub

    Private Sub RemoteMouse_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Get maximum distance we can move the mouse cursor at a time
        pointsToMove = tfbSettings.GetIntegerSetting("remoteMousePointsToMove", 5)
        ' Position where we want the highlight
        Me.Top = mNewMousePosition.Y
        ' NewMousePosition is the form's top-left corner, not the highlight's centre.
        Me.Left = mNewMousePosition.X
        ' Size the highlight
        Me.Width = mNewSize
        Me.Height = mNewSize

        MceRemote.Initialize(Me.Handle, 0)
    End Sub

    Public Sub LeftClick()
        mButtonClicked = 2
        UpdateMousePosition()
        Me.Close()
    End Sub

    Public Sub RightClick()
        mButtonClicked = 8
        UpdateMousePosition()
        Me.Close()
    End Sub

    ' Records where the form now is (its top-left corner), for the caller to move the mouse there
    Private Sub UpdateMousePosition()
        mNewMousePosition = New System.Drawing.Point(Me.Left, Me.Top)
    End Sub

#End Region

End Class
