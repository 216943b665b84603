''' <summary>
''' Details window of one scale: shows its model and the time of its last answer. The scale
''' updates Model and Speed while IsAlive is True.
''' </summary>
Public Class FormMonitor
    Inherits System.Windows.Forms.Form

#Region " Fields "
    Private _MonitoringScale As ClassScale = Nothing
    Private _IsAlive As Boolean = False
    Private LabelModelCaption As Label
    Private LabelModel As Label
    Private LabelSpeedCaption As Label
    Private LabelSpeed As Label
#End Region

#Region " Constructor "
    Public Sub New()
        MyBase.New()
        Dim _Table As New TableLayoutPanel
        _Table.Dock = DockStyle.Fill
        _Table.ColumnCount = 2
        _Table.RowCount = 2
        _Table.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 80.0!))
        _Table.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        LabelModelCaption = NewLabel("LabelModelCaption", "Model")
        LabelModel = NewLabel("LabelModel", "")
        LabelSpeedCaption = NewLabel("LabelSpeedCaption", "Speed")
        LabelSpeed = NewLabel("LabelSpeed", "")
        _Table.Controls.Add(LabelModelCaption, 0, 0)
        _Table.Controls.Add(LabelModel, 1, 0)
        _Table.Controls.Add(LabelSpeedCaption, 0, 1)
        _Table.Controls.Add(LabelSpeed, 1, 1)
        Me.Controls.Add(_Table)
        Me.ClientSize = New Size(300, 70)
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.Text = "Details"
    End Sub

    Private Function NewLabel(ByVal Name As String, ByVal Text As String) As Label
        Dim _Label As New Label
        _Label.Name = Name
        _Label.Text = Text
        _Label.Dock = DockStyle.Fill
        _Label.TextAlign = ContentAlignment.MiddleLeft
        Return _Label
    End Function
#End Region

#Region " Properties "
    ''' <summary>
    ''' The scale shown: its description becomes the window title.
    ''' </summary>
    Public WriteOnly Property MonitoringScale As ClassScale
        Set(ByVal value As ClassScale)
            _MonitoringScale = value
            If _MonitoringScale IsNot Nothing Then
                Me.Text = _MonitoringScale.Description
            End If
        End Set
    End Property

    ''' <summary>
    ''' Model of the scale, as the scale reports it.
    ''' </summary>
    Public WriteOnly Property Model As String
        Set(ByVal value As String)
            LabelModel.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Time of the last answer (e.g. "42 ms").
    ''' </summary>
    Public WriteOnly Property Speed As String
        Set(ByVal value As String)
            LabelSpeed.Text = value
        End Set
    End Property

    ''' <summary>
    ''' True from the moment the window is shown until it is closed or disposed.
    ''' </summary>
    Public ReadOnly Property IsAlive As Boolean
        Get
            Return _IsAlive AndAlso Not Me.IsDisposed
        End Get
    End Property
#End Region

#Region " Events "
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        _IsAlive = True
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        _IsAlive = False
        MyBase.OnFormClosed(e)
    End Sub
#End Region

End Class
