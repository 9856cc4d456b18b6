Public Class CursorArrows

    Private remainingFlashes As Integer = 0
    Private unlimitedFlashes As Boolean
    Private cursorShowing As Boolean = True


    Private mTopPosition As Integer = 0
    Private mLeftPosition As Integer = 0

    Public Property TopPosition() As Integer
        Get
            Return mTopPosition
        End Get
        Set(ByVal value As Integer)
            mTopPosition = value
        End Set
    End Property

    Public Property LeftPosition() As Integer
        Get
            Return mLeftPosition
        End Get
        Set(ByVal value As Integer)
            mLeftPosition = value
        End Set
    End Property

    Private Sub CursorArrows_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pictureArrows.Click, Me.Click

        Me.Close()

    End Sub


    Private Sub CursorArrows_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Me.Close()
    End Sub

    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)

        'Pass messages to class that can decipher remote control buttons pressed and codes received
        If Me.MceRemote.WndProcHandler(msg.Msg, msg.LParam, TenFootBrowser.tfbSettings, "") = False Then
            MyBase.WndProc(msg)
        End If

    End Sub

    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed
        'Just close the form.
        Me.Close()
    End Sub

    Private Sub CursorArrows_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The position properties must be set before the form is shown.
        Me.Top = mTopPosition
        Me.Left = mLeftPosition

        remainingFlashes = tfbSettings.GetIntegerSetting("timesToFlashCursor", 3)
        ' Zero or a negative setting flashes until a click, key or remote button closes the form.
        unlimitedFlashes = (remainingFlashes <= 0)

        Me.flashTimer.Interval = tfbSettings.GetIntegerSetting("timeToFlashCursor", 750)

        Me.Visible = True
        Me.flashTimer.Enabled = True

        Me.MceRemote.Initialize(Me.Handle, 0)

    End Sub

    Private Sub flashTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles flashTimer.Tick

        If cursorShowing Then
            If Not unlimitedFlashes Then
                ' Each hide uses up one flash, so with the default of 3 the arrow is shown three
                ' times and the form closes on the fifth tick.
                remainingFlashes -= 1
                If remainingFlashes <= 0 Then
                    Me.Close()
                    Return
                End If
            End If

            'Need to keep turning it off and on, because cursor is pinned to desktop, and not to webpages
            If Me.Top < 0 Then
                Me.Top = -Me.Height - 2
            Else
                Me.Top = -Me.Top - Me.Height - 2
            End If

            cursorShowing = False
        Else
            ' Shows again at the stored position, not the current Top, which the hide step has
            ' changed.
            Me.Top = mTopPosition
            cursorShowing = True
        End If

    End Sub
End Class
