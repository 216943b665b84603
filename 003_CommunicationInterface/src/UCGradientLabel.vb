''' <summary>
''' Caption bar: a control that paints its caption over its background (image or colour) with the
''' chosen alignment and the control's padding.
''' </summary>
Public Class UCGradientLabel
    Inherits System.Windows.Forms.UserControl

#Region " Fields "
    ''' <summary>
    ''' Defaults to MiddleLeft. OnPaint reads it on every paint, which is why the TextAlignment
    ''' setter invalidates the control.
    ''' </summary>
    Private _TextAlignment As ContentAlignment = ContentAlignment.MiddleLeft
#End Region

#Region " Constructor "
    Public Sub New()
        MyBase.New()
        ' UserPaint with AllPaintingInWmPaint does all drawing in the paint message, and
        ' OptimizedDoubleBuffer stops the caption flickering. ResizeRedraw repaints the whole
        ' client area on resize, so a centred or right-aligned caption moves with the new size.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
    End Sub
#End Region

#Region " Properties "
    ''' <summary>
    ''' Text painted in the bar; it is the control's Text, so a translation by tag changes it too.
    ''' </summary>
    Public Property Caption As String
        Get
            Return Me.Text
        End Get
        Set(ByVal value As String)
            Me.Text = value
            ' Invalidate only queues a repaint, so several property changes in a row cost one
            ' paint.
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Where the caption is placed inside the bar.
    ''' </summary>
    Public Property TextAlignment As ContentAlignment
        Get
            Return _TextAlignment
        End Get
        Set(ByVal value As ContentAlignment)
            _TextAlignment = value
            Me.Invalidate()
        End Set
    End Property
#End Region

#Region " Painting "
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' The base call raises the Paint event first, so anything handlers draw lies under the
        ' caption.
        MyBase.OnPaint(e)
        Try
            ' The caption never wraps: text wider than the bounds is cut and ends in an ellipsis.
            Dim _Flags As TextFormatFlags = TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis
            ' The first Select picks the column and the second the row; Case Else catches the
            ' three Right values here and the three Bottom values below. For example, BottomCenter
            ' gives HorizontalCenter plus Bottom.
            Select Case _TextAlignment
                Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
                    _Flags = _Flags Or TextFormatFlags.Left
                Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                    _Flags = _Flags Or TextFormatFlags.HorizontalCenter
                Case Else
                    _Flags = _Flags Or TextFormatFlags.Right
            End Select
            Select Case _TextAlignment
                Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                    _Flags = _Flags Or TextFormatFlags.Top
                Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                    _Flags = _Flags Or TextFormatFlags.VerticalCenter
                Case Else
                    _Flags = _Flags Or TextFormatFlags.Bottom
            End Select
            ' The client area less the padding. With a width of 200 and a padding of 5 left and 10
            ' right, the text box starts at x 5 and is 185 wide.
            Dim _Bounds As Rectangle = New Rectangle(Me.Padding.Left, Me.Padding.Top, _
                                                     Me.ClientSize.Width - Me.Padding.Horizontal, _
                                                     Me.ClientSize.Height - Me.Padding.Vertical)
            TextRenderer.DrawText(e.Graphics, Me.Text, Me.Font, _Bounds, Me.ForeColor, _Flags)
        Catch ex As Exception
            ' A paint failure is written to the log instead of escaping the paint message.
            LogFile.LOG_FILE.FileLog(ex)
        End Try
    End Sub
#End Region

End Class
