<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UserControlConfiguration
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBoxHotKeyConfiguration = New System.Windows.Forms.GroupBox()
        Me.GroupBoxExtras = New System.Windows.Forms.GroupBox()
        Me.CheckBoxDate = New System.Windows.Forms.CheckBox()
        Me.CheckBoxUM = New System.Windows.Forms.CheckBox()
        Me.GroupBoxKeysMain = New System.Windows.Forms.GroupBox()
        Me.GroupBoxKeys = New System.Windows.Forms.GroupBox()
        Me.ListViewKeys = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.GroupBoxKeyModifiers = New System.Windows.Forms.GroupBox()
        Me.RadioButtonWin = New System.Windows.Forms.RadioButton()
        Me.RadioButtonNone = New System.Windows.Forms.RadioButton()
        Me.RadioButtonAlt = New System.Windows.Forms.RadioButton()
        Me.RadioButtonControl = New System.Windows.Forms.RadioButton()
        Me.RadioButtonShift = New System.Windows.Forms.RadioButton()
        Me.GroupBoxFooter = New System.Windows.Forms.GroupBox()
        Me.RadioButtonNoFooter = New System.Windows.Forms.RadioButton()
        Me.RadioButtonTAB = New System.Windows.Forms.RadioButton()
        Me.RadioButtonCRLF = New System.Windows.Forms.RadioButton()
        Me.RadioButtonCR = New System.Windows.Forms.RadioButton()
        Me.CheckBoxUseHotKey = New System.Windows.Forms.CheckBox()
        Me.GroupBoxHotKeyConfiguration.SuspendLayout()
        Me.GroupBoxExtras.SuspendLayout()
        Me.GroupBoxKeysMain.SuspendLayout()
        Me.GroupBoxKeys.SuspendLayout()
        Me.GroupBoxKeyModifiers.SuspendLayout()
        Me.GroupBoxFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxHotKeyConfiguration
        '
        Me.GroupBoxHotKeyConfiguration.Controls.Add(Me.GroupBoxExtras)
        Me.GroupBoxHotKeyConfiguration.Controls.Add(Me.GroupBoxKeysMain)
        Me.GroupBoxHotKeyConfiguration.Controls.Add(Me.GroupBoxFooter)
        Me.GroupBoxHotKeyConfiguration.Controls.Add(Me.CheckBoxUseHotKey)
        Me.GroupBoxHotKeyConfiguration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxHotKeyConfiguration.Location = New System.Drawing.Point(0, 0)
        Me.GroupBoxHotKeyConfiguration.Name = "GroupBoxHotKeyConfiguration"
        Me.GroupBoxHotKeyConfiguration.Size = New System.Drawing.Size(267, 307)
        Me.GroupBoxHotKeyConfiguration.TabIndex = 1
        Me.GroupBoxHotKeyConfiguration.TabStop = False
        Me.GroupBoxHotKeyConfiguration.Text = "Hot Key Configuration"
        '
        'GroupBoxExtras
        '
        Me.GroupBoxExtras.Controls.Add(Me.CheckBoxDate)
        Me.GroupBoxExtras.Controls.Add(Me.CheckBoxUM)
        Me.GroupBoxExtras.Location = New System.Drawing.Point(6, 257)
        Me.GroupBoxExtras.Name = "GroupBoxExtras"
        Me.GroupBoxExtras.Size = New System.Drawing.Size(255, 43)
        Me.GroupBoxExtras.TabIndex = 22
        Me.GroupBoxExtras.TabStop = False
        Me.GroupBoxExtras.Text = "Send UM (g, kg, ...) and Date"
        Me.GroupBoxExtras.Visible = False
        '
        'CheckBoxDate
        '
        Me.CheckBoxDate.AutoSize = True
        Me.CheckBoxDate.Location = New System.Drawing.Point(135, 20)
        Me.CheckBoxDate.Name = "CheckBoxDate"
        Me.CheckBoxDate.Size = New System.Drawing.Size(101, 17)
        Me.CheckBoxDate.TabIndex = 1
        Me.CheckBoxDate.Text = "Yes, Send Date"
        Me.CheckBoxDate.UseVisualStyleBackColor = True
        '
        'CheckBoxUM
        '
        Me.CheckBoxUM.AutoSize = True
        Me.CheckBoxUM.Location = New System.Drawing.Point(12, 20)
        Me.CheckBoxUM.Name = "CheckBoxUM"
        Me.CheckBoxUM.Size = New System.Drawing.Size(95, 17)
        Me.CheckBoxUM.TabIndex = 0
        Me.CheckBoxUM.Text = "Yes, Send UM"
        Me.CheckBoxUM.UseVisualStyleBackColor = True
        '
        'GroupBoxKeysMain
        '
        Me.GroupBoxKeysMain.Controls.Add(Me.GroupBoxKeys)
        Me.GroupBoxKeysMain.Controls.Add(Me.GroupBoxKeyModifiers)
        Me.GroupBoxKeysMain.Location = New System.Drawing.Point(6, 42)
        Me.GroupBoxKeysMain.Name = "GroupBoxKeysMain"
        Me.GroupBoxKeysMain.Size = New System.Drawing.Size(255, 156)
        Me.GroupBoxKeysMain.TabIndex = 20
        Me.GroupBoxKeysMain.TabStop = False
        Me.GroupBoxKeysMain.Text = "Keys"
        Me.GroupBoxKeysMain.Visible = False
        '
        'GroupBoxKeys
        '
        Me.GroupBoxKeys.Controls.Add(Me.ListViewKeys)
        Me.GroupBoxKeys.Location = New System.Drawing.Point(129, 19)
        Me.GroupBoxKeys.Name = "GroupBoxKeys"
        Me.GroupBoxKeys.Size = New System.Drawing.Size(120, 131)
        Me.GroupBoxKeys.TabIndex = 1
        Me.GroupBoxKeys.TabStop = False
        Me.GroupBoxKeys.Text = "Keys"
        '
        'ListViewKeys
        '
        Me.ListViewKeys.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.ListViewKeys.FullRowSelect = True
        Me.ListViewKeys.Location = New System.Drawing.Point(6, 19)
        Me.ListViewKeys.Name = "ListViewKeys"
        Me.ListViewKeys.ShowGroups = False
        Me.ListViewKeys.Size = New System.Drawing.Size(108, 106)
        Me.ListViewKeys.TabIndex = 0
        Me.ListViewKeys.UseCompatibleStateImageBehavior = False
        Me.ListViewKeys.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Available Keys"
        Me.ColumnHeader1.Width = 85
        '
        'GroupBoxKeyModifiers
        '
        Me.GroupBoxKeyModifiers.Controls.Add(Me.RadioButtonWin)
        Me.GroupBoxKeyModifiers.Controls.Add(Me.RadioButtonNone)
        Me.GroupBoxKeyModifiers.Controls.Add(Me.RadioButtonAlt)
        Me.GroupBoxKeyModifiers.Controls.Add(Me.RadioButtonControl)
        Me.GroupBoxKeyModifiers.Controls.Add(Me.RadioButtonShift)
        Me.GroupBoxKeyModifiers.Location = New System.Drawing.Point(6, 19)
        Me.GroupBoxKeyModifiers.Name = "GroupBoxKeyModifiers"
        Me.GroupBoxKeyModifiers.Size = New System.Drawing.Size(120, 131)
        Me.GroupBoxKeyModifiers.TabIndex = 0
        Me.GroupBoxKeyModifiers.TabStop = False
        Me.GroupBoxKeyModifiers.Text = "Control Keys"
        '
        'RadioButtonWin
        '
        Me.RadioButtonWin.AutoSize = True
        Me.RadioButtonWin.Location = New System.Drawing.Point(6, 108)
        Me.RadioButtonWin.Name = "RadioButtonWin"
        Me.RadioButtonWin.Size = New System.Drawing.Size(44, 17)
        Me.RadioButtonWin.TabIndex = 8
        Me.RadioButtonWin.Text = "Win"
        Me.RadioButtonWin.UseVisualStyleBackColor = True
        '
        'RadioButtonNone
        '
        Me.RadioButtonNone.AutoSize = True
        Me.RadioButtonNone.Checked = True
        Me.RadioButtonNone.Location = New System.Drawing.Point(6, 19)
        Me.RadioButtonNone.Name = "RadioButtonNone"
        Me.RadioButtonNone.Size = New System.Drawing.Size(51, 17)
        Me.RadioButtonNone.TabIndex = 7
        Me.RadioButtonNone.TabStop = True
        Me.RadioButtonNone.Text = "None"
        Me.RadioButtonNone.UseVisualStyleBackColor = True
        '
        'RadioButtonAlt
        '
        Me.RadioButtonAlt.AutoSize = True
        Me.RadioButtonAlt.Location = New System.Drawing.Point(6, 42)
        Me.RadioButtonAlt.Name = "RadioButtonAlt"
        Me.RadioButtonAlt.Size = New System.Drawing.Size(37, 17)
        Me.RadioButtonAlt.TabIndex = 6
        Me.RadioButtonAlt.Text = "Alt"
        Me.RadioButtonAlt.UseVisualStyleBackColor = True
        '
        'RadioButtonControl
        '
        Me.RadioButtonControl.AutoSize = True
        Me.RadioButtonControl.Location = New System.Drawing.Point(6, 65)
        Me.RadioButtonControl.Name = "RadioButtonControl"
        Me.RadioButtonControl.Size = New System.Drawing.Size(58, 17)
        Me.RadioButtonControl.TabIndex = 5
        Me.RadioButtonControl.Text = "Control"
        Me.RadioButtonControl.UseVisualStyleBackColor = True
        '
        'RadioButtonShift
        '
        Me.RadioButtonShift.AutoSize = True
        Me.RadioButtonShift.Location = New System.Drawing.Point(6, 88)
        Me.RadioButtonShift.Name = "RadioButtonShift"
        Me.RadioButtonShift.Size = New System.Drawing.Size(46, 17)
        Me.RadioButtonShift.TabIndex = 4
        Me.RadioButtonShift.Text = "Shift"
        Me.RadioButtonShift.UseVisualStyleBackColor = True
        '
        'GroupBoxFooter
        '
        Me.GroupBoxFooter.Controls.Add(Me.RadioButtonNoFooter)
        Me.GroupBoxFooter.Controls.Add(Me.RadioButtonTAB)
        Me.GroupBoxFooter.Controls.Add(Me.RadioButtonCRLF)
        Me.GroupBoxFooter.Controls.Add(Me.RadioButtonCR)
        Me.GroupBoxFooter.Location = New System.Drawing.Point(6, 204)
        Me.GroupBoxFooter.Name = "GroupBoxFooter"
        Me.GroupBoxFooter.Size = New System.Drawing.Size(255, 47)
        Me.GroupBoxFooter.TabIndex = 21
        Me.GroupBoxFooter.TabStop = False
        Me.GroupBoxFooter.Text = "Footer"
        Me.GroupBoxFooter.Visible = False
        '
        'RadioButtonNoFooter
        '
        Me.RadioButtonNoFooter.AutoSize = True
        Me.RadioButtonNoFooter.Checked = True
        Me.RadioButtonNoFooter.Location = New System.Drawing.Point(168, 19)
        Me.RadioButtonNoFooter.Name = "RadioButtonNoFooter"
        Me.RadioButtonNoFooter.Size = New System.Drawing.Size(56, 17)
        Me.RadioButtonNoFooter.TabIndex = 3
        Me.RadioButtonNoFooter.TabStop = True
        Me.RadioButtonNoFooter.Text = "NONE"
        Me.RadioButtonNoFooter.UseVisualStyleBackColor = True
        '
        'RadioButtonTAB
        '
        Me.RadioButtonTAB.AutoSize = True
        Me.RadioButtonTAB.Location = New System.Drawing.Point(116, 19)
        Me.RadioButtonTAB.Name = "RadioButtonTAB"
        Me.RadioButtonTAB.Size = New System.Drawing.Size(46, 17)
        Me.RadioButtonTAB.TabIndex = 2
        Me.RadioButtonTAB.Text = "TAB"
        Me.RadioButtonTAB.UseVisualStyleBackColor = True
        '
        'RadioButtonCRLF
        '
        Me.RadioButtonCRLF.AutoSize = True
        Me.RadioButtonCRLF.Location = New System.Drawing.Point(58, 19)
        Me.RadioButtonCRLF.Name = "RadioButtonCRLF"
        Me.RadioButtonCRLF.Size = New System.Drawing.Size(52, 17)
        Me.RadioButtonCRLF.TabIndex = 1
        Me.RadioButtonCRLF.Text = "CRLF"
        Me.RadioButtonCRLF.UseVisualStyleBackColor = True
        '
        'RadioButtonCR
        '
        Me.RadioButtonCR.AutoSize = True
        Me.RadioButtonCR.Location = New System.Drawing.Point(12, 19)
        Me.RadioButtonCR.Name = "RadioButtonCR"
        Me.RadioButtonCR.Size = New System.Drawing.Size(40, 17)
        Me.RadioButtonCR.TabIndex = 0
        Me.RadioButtonCR.Text = "CR"
        Me.RadioButtonCR.UseVisualStyleBackColor = True
        '
        'CheckBoxUseHotKey
        '
        Me.CheckBoxUseHotKey.AutoSize = True
        Me.CheckBoxUseHotKey.Location = New System.Drawing.Point(6, 19)
        Me.CheckBoxUseHotKey.Name = "CheckBoxUseHotKey"
        Me.CheckBoxUseHotKey.Size = New System.Drawing.Size(100, 17)
        Me.CheckBoxUseHotKey.TabIndex = 19
        Me.CheckBoxUseHotKey.Text = "Enable Hot Key"
        Me.CheckBoxUseHotKey.UseVisualStyleBackColor = True
        '
        'UserControlHotKeysConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GroupBoxHotKeyConfiguration)
        Me.Name = "UserControlHotKeysConfiguration"
        Me.Size = New System.Drawing.Size(267, 307)
        Me.GroupBoxHotKeyConfiguration.ResumeLayout(False)
        Me.GroupBoxHotKeyConfiguration.PerformLayout()
        Me.GroupBoxExtras.ResumeLayout(False)
        Me.GroupBoxExtras.PerformLayout()
        Me.GroupBoxKeysMain.ResumeLayout(False)
        Me.GroupBoxKeys.ResumeLayout(False)
        Me.GroupBoxKeyModifiers.ResumeLayout(False)
        Me.GroupBoxKeyModifiers.PerformLayout()
        Me.GroupBoxFooter.ResumeLayout(False)
        Me.GroupBoxFooter.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBoxHotKeyConfiguration As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxExtras As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBoxDate As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxUM As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBoxKeysMain As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxKeys As System.Windows.Forms.GroupBox
    Friend WithEvents ListViewKeys As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents GroupBoxKeyModifiers As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonWin As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonNone As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonAlt As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonControl As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonShift As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBoxFooter As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonNoFooter As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonTAB As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonCRLF As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonCR As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBoxUseHotKey As System.Windows.Forms.CheckBox

End Class
