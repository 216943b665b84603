Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UCScales
    ''' <summary>
    ''' Variabile di progettazione necessaria.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Dispose the object.  
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    'Può essere modificato usando Progettazione Windows Form.  
    'Non modificarlo utilizzando l'editor del codice.
    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UCScales))
        Me.ContextMenuStripScales = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItemAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemAddTS = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemConfigure = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItemConnect = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemDisconnect = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.StartListenerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StopListenerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItemDetails = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageListScales = New System.Windows.Forms.ImageList(Me.components)
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.UcGradientLabelAvailableScales = New CommunicationInterface.UCGradientLabel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ListViewScales = New System.Windows.Forms.ListView()
        Me.ColumnHeaderScale = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderConnection = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderConnectionState = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderListenerState = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderData = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderTime = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderAdvanced = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStripScales.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuStripScales
        '
        Me.ContextMenuStripScales.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemAdd, Me.ToolStripMenuItemAddTS, Me.ToolStripMenuItemConfigure, Me.ToolStripMenuItemDelete, Me.ToolStripSeparator1, Me.ToolStripMenuItemConnect, Me.ToolStripMenuItemDisconnect, Me.ToolStripSeparator2, Me.StartListenerToolStripMenuItem, Me.StopListenerToolStripMenuItem, Me.ToolStripSeparator3, Me.ToolStripMenuItemDetails})
        Me.ContextMenuStripScales.Name = "ContextMenuStripScales"
        Me.ContextMenuStripScales.Size = New System.Drawing.Size(194, 220)
        '
        'ToolStripMenuItemAdd
        '
        Me.ToolStripMenuItemAdd.Image = CType(resources.GetObject("ToolStripMenuItemAdd.Image"), System.Drawing.Image)
        Me.ToolStripMenuItemAdd.Name = "ToolStripMenuItemAdd"
        Me.ToolStripMenuItemAdd.Size = New System.Drawing.Size(193, 22)
        Me.ToolStripMenuItemAdd.Tag = "CMM0058"
        Me.ToolStripMenuItemAdd.Text = "Add new scale"
        '
        'ToolStripMenuItemAddTS
        '
        Me.ToolStripMenuItemAddTS.Image = My.Resources.Resources.TS
        Me.ToolStripMenuItemAddTS.ImageTransparentColor = System.Drawing.Color.White
        Me.ToolStripMenuItemAddTS.Name = "ToolStripMenuItemAddTS"
        Me.ToolStripMenuItemAddTS.Size = New System.Drawing.Size(193, 22)
        Me.ToolStripMenuItemAddTS.Tag = "CMM0059"
        Me.ToolStripMenuItemAddTS.Text = "Add new TouchScreen"
        '
        'ToolStripMenuItemConfigure
        '
        Me.ToolStripMenuItemConfigure.Image = CType(resources.GetObject("ToolStripMenuItemConfigure.Image"), System.Drawing.Image)
        Me.ToolStripMenuItemConfigure.Name = "ToolStripMenuItemConfigure"
        Me.ToolStripMenuItemConfigure.Size = New System.Drawing.Size(193, 22)
        Me.ToolStripMenuItemConfigure.Tag = "CMM0060"
        Me.ToolStripMenuItemConfigure.Text = "Configure"
        '
        'ToolStripMenuItemDelete
        '
        Me.ToolStripMenuItemDelete.Image = CType(resources.GetObject("ToolStripMenuItemDelete.Image"), System.Drawing.Image)
        Me.ToolStripMenuItemDelete.Name = "ToolStripMenuItemDelete"
        Me.ToolStripMenuItemDelete.Size = New System.Drawing.Size(193, 22)
        Me.ToolStripMenuItemDelete.Tag = "CMM0061"
        Me.ToolStripMenuItemDelete.Text = "Delete"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(190, 6)
        '
        'ToolStripMenuItemConnect
        '
        Me.ToolStripMenuItemConnect.Image = CType(resources.GetObject("ToolStripMenuItemConnect.Image"), System.Drawing.Image)
        Me.ToolStripMenuItemConnect.Name = "ToolStripMenuItemConnect"
        Me.ToolStripMenuItemConnect.Size = New System.Drawing.Size(193, 22)
        Me.ToolStripMenuItemConnect.Tag = "CMM0062"
        Me.ToolStripMenuItemConnect.Text = "Connect"
        '
        'ToolStripMenuItemDisconnect
        '
        Me.ToolStripMenuItemDisconnect.Image = CType(resources.GetObject("ToolStripMenuItemDisconnect.Image"), System.Drawing.Image)
        Me.ToolStripMenuItemDisconnect.Name = "ToolStripMenuItemDisconnect"
        Me.ToolStripMenuItemDisconnect.Size = New System.Drawing.Size(193, 22)
        Me.ToolStripMenuItemDisconnect.Tag = "CMM0063"
        Me.ToolStripMenuItemDisconnect.Text = "Disconnect"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(190, 6)
        '
        'StartListenerToolStripMenuItem
        '
        Me.StartListenerToolStripMenuItem.Image = CType(resources.GetObject("StartListenerToolStripMenuItem.Image"), System.Drawing.Image)
        Me.StartListenerToolStripMenuItem.Name = "StartListenerToolStripMenuItem"
        Me.StartListenerToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.StartListenerToolStripMenuItem.Tag = "CMM0064"
        Me.StartListenerToolStripMenuItem.Text = "Start Listener"
        Me.StartListenerToolStripMenuItem.Visible = False
        '
        'StopListenerToolStripMenuItem
        '
        Me.StopListenerToolStripMenuItem.Image = CType(resources.GetObject("StopListenerToolStripMenuItem.Image"), System.Drawing.Image)
        Me.StopListenerToolStripMenuItem.Name = "StopListenerToolStripMenuItem"
        Me.StopListenerToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.StopListenerToolStripMenuItem.Tag = "CMM0065"
        Me.StopListenerToolStripMenuItem.Text = "Stop Listener"
        Me.StopListenerToolStripMenuItem.Visible = False
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(190, 6)
        Me.ToolStripSeparator3.Visible = False
        '
        'ToolStripMenuItemDetails
        '
        Me.ToolStripMenuItemDetails.Image = CType(resources.GetObject("ToolStripMenuItemDetails.Image"), System.Drawing.Image)
        Me.ToolStripMenuItemDetails.Name = "ToolStripMenuItemDetails"
        Me.ToolStripMenuItemDetails.Size = New System.Drawing.Size(193, 22)
        Me.ToolStripMenuItemDetails.Tag = "CMM0066"
        Me.ToolStripMenuItemDetails.Text = "Details"
        '
        'ImageListScales
        '
        Me.ImageListScales.ImageStream = CType(resources.GetObject("ImageListScales.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListScales.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListScales.Images.SetKeyName(0, "")
        Me.ImageListScales.Images.SetKeyName(1, "")
        Me.ImageListScales.Images.SetKeyName(2, "")
        Me.ImageListScales.Images.SetKeyName(3, "")
        Me.ImageListScales.Images.SetKeyName(4, "")
        Me.ImageListScales.Images.SetKeyName(5, "")
        Me.ImageListScales.Images.SetKeyName(6, "")
        Me.ImageListScales.Images.SetKeyName(7, "")
        Me.ImageListScales.Images.SetKeyName(8, "")
        Me.ImageListScales.Images.SetKeyName(9, "")
        Me.ImageListScales.Images.SetKeyName(10, "")
        Me.ImageListScales.Images.SetKeyName(11, "")
        Me.ImageListScales.Images.SetKeyName(12, "")
        Me.ImageListScales.Images.SetKeyName(13, "")
        Me.ImageListScales.Images.SetKeyName(14, "")
        Me.ImageListScales.Images.SetKeyName(15, "")
        Me.ImageListScales.Images.SetKeyName(16, "")
        Me.ImageListScales.Images.SetKeyName(17, "")
        Me.ImageListScales.Images.SetKeyName(18, "Printer.png")
        Me.ImageListScales.Images.SetKeyName(19, "TS.png")
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.UcGradientLabelAvailableScales, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 23.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(553, 192)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'UcGradientLabelAvailableScales
        '
        Me.UcGradientLabelAvailableScales.BackgroundImage = CType(resources.GetObject("UcGradientLabelAvailableScales.BackgroundImage"), System.Drawing.Image)
        Me.UcGradientLabelAvailableScales.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.UcGradientLabelAvailableScales.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.UcGradientLabelAvailableScales.Caption = "Available Scales"
        Me.TableLayoutPanel1.SetColumnSpan(Me.UcGradientLabelAvailableScales, 3)
        Me.UcGradientLabelAvailableScales.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcGradientLabelAvailableScales.Location = New System.Drawing.Point(3, 3)
        Me.UcGradientLabelAvailableScales.Name = "UcGradientLabelAvailableScales"
        Me.UcGradientLabelAvailableScales.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.UcGradientLabelAvailableScales.Size = New System.Drawing.Size(547, 17)
        Me.UcGradientLabelAvailableScales.TabIndex = 1
        Me.UcGradientLabelAvailableScales.Tag = "CMM0001"
        Me.UcGradientLabelAvailableScales.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel1
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.Panel1, 3)
        Me.Panel1.Controls.Add(Me.ListViewScales)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 26)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(547, 163)
        Me.Panel1.TabIndex = 5
        '
        'ListViewScales
        '
        Me.ListViewScales.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderScale, Me.ColumnHeaderConnection, Me.ColumnHeaderConnectionState, Me.ColumnHeaderListenerState, Me.ColumnHeaderData, Me.ColumnHeaderTime, Me.ColumnHeaderAdvanced})
        Me.ListViewScales.ContextMenuStrip = Me.ContextMenuStripScales
        Me.ListViewScales.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewScales.FullRowSelect = True
        Me.ListViewScales.LargeImageList = Me.ImageListScales
        Me.ListViewScales.Location = New System.Drawing.Point(0, 0)
        Me.ListViewScales.MultiSelect = False
        Me.ListViewScales.Name = "ListViewScales"
        Me.ListViewScales.ShowGroups = False
        Me.ListViewScales.Size = New System.Drawing.Size(547, 163)
        Me.ListViewScales.SmallImageList = Me.ImageListScales
        Me.ListViewScales.TabIndex = 0
        Me.ListViewScales.Tag = ""
        Me.ListViewScales.UseCompatibleStateImageBehavior = False
        Me.ListViewScales.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderScale
        '
        Me.ColumnHeaderScale.Tag = "CMM0002"
        Me.ColumnHeaderScale.Text = "Scales"
        Me.ColumnHeaderScale.Width = 300
        '
        'ColumnHeaderConnection
        '
        Me.ColumnHeaderConnection.Tag = "CMM0003"
        Me.ColumnHeaderConnection.Text = "Connection"
        Me.ColumnHeaderConnection.Width = 150
        '
        'ColumnHeaderConnectionState
        '
        Me.ColumnHeaderConnectionState.Tag = "CMM0004"
        Me.ColumnHeaderConnectionState.Text = "Status"
        Me.ColumnHeaderConnectionState.Width = 100
        '
        'ColumnHeaderListenerState
        '
        Me.ColumnHeaderListenerState.Tag = "CMM0005"
        Me.ColumnHeaderListenerState.Text = "Listener"
        Me.ColumnHeaderListenerState.Width = 100
        '
        'ColumnHeaderData
        '
        Me.ColumnHeaderData.Tag = "CMM0006"
        Me.ColumnHeaderData.Text = "Data"
        Me.ColumnHeaderData.Width = 150
        '
        'ColumnHeaderTime
        '
        Me.ColumnHeaderTime.Tag = "CMM0007"
        Me.ColumnHeaderTime.Text = "Speed"
        Me.ColumnHeaderTime.Width = 100
        '
        'ColumnHeaderAdvanced
        '
        Me.ColumnHeaderAdvanced.Tag = "CMM008"
        Me.ColumnHeaderAdvanced.Text = "Advanced"
        Me.ColumnHeaderAdvanced.Width = 200
        '
        'UCScales
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.DoubleBuffered = True
        Me.Name = "UCScales"
        Me.Size = New System.Drawing.Size(553, 192)
        Me.ContextMenuStripScales.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ContextMenuStripScales As ContextMenuStrip
    Public WithEvents ToolStripMenuItemAdd As ToolStripMenuItem
    Public WithEvents ToolStripMenuItemConfigure As ToolStripMenuItem
    Public WithEvents ToolStripMenuItemDelete As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Public WithEvents ToolStripMenuItemConnect As ToolStripMenuItem
    Public WithEvents ToolStripMenuItemDisconnect As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItemDetails As ToolStripMenuItem
    Public WithEvents StartListenerToolStripMenuItem As ToolStripMenuItem
    Public WithEvents StopListenerToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents ImageListScales As ImageList
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents UcGradientLabelAvailableScales As UCGradientLabel
    Friend WithEvents ListViewScales As ListView
    Friend WithEvents ColumnHeaderScale As ColumnHeader
    Friend WithEvents ColumnHeaderConnection As ColumnHeader
    Friend WithEvents ColumnHeaderConnectionState As ColumnHeader
    Friend WithEvents ColumnHeaderListenerState As ColumnHeader
    Friend WithEvents ColumnHeaderData As ColumnHeader
    Friend WithEvents ColumnHeaderTime As ColumnHeader
    Friend WithEvents ColumnHeaderAdvanced As ColumnHeader
    Friend WithEvents Panel1 As Panel
    Friend WithEvents ToolStripMenuItemAddTS As ToolStripMenuItem
End Class
