''' <summary>
''' The window: the scales list (its context menu adds, configures, deletes, connects, disconnects,
''' starts and stops the listener and shows details) above the hot-key settings.
''' </summary>
Public Class FormHost
    Inherits Form

    Private WithEvents UCScalesList As CommunicationInterface.UCScales
    Private HotKeys As HotKeysInterface.UserControlConfiguration

    Public Sub New()
        UCScalesList = New CommunicationInterface.UCScales With {.Name = "UCScalesList", .Dock = DockStyle.Fill}
        HotKeys = New HotKeysInterface.UserControlConfiguration With {.Name = "HotKeys", .Dock = DockStyle.Bottom}
        Me.Controls.Add(UCScalesList)
        Me.Controls.Add(HotKeys)
        Me.Name = "FormHost"
        Me.Tag = "HOST0001"
        Me.Text = "Scales"
        Me.ClientSize = New Size(820, 640)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        UCScalesList.ParentContainer = Nothing
        UCScalesList.LoadScales()
        Translate()
    End Sub

    ''' <summary>
    ''' Translates the window through the selected language, when one was loaded.
    ''' </summary>
    Private Sub Translate()
        Dim _Language As LanguageInterface.ClassLanguage = LanguageInterface.ModuleLanguage.SelectedLanguage
        If _Language Is Nothing Then Exit Sub
        _Language.CercaControlli(Me)
        UCScalesList.TranslateAll()
        HotKeys.GroupBoxHotKeyConfiguration_Text = _Language.GetValue("HKY0001", "Hot keys")
        HotKeys.GroupBoxKeys_Text = _Language.GetValue("HKY0002", "Keys")
        HotKeys.GroupBoxControlKeys_Text = _Language.GetValue("HKY0003", "Control keys")
        HotKeys.GroupBoxFooter_Text = _Language.GetValue("HKY0004", "Footer")
        HotKeys.GroupBoxExtras_Text = _Language.GetValue("HKY0005", "Extras")
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        UCScalesList.Disable()
        MyBase.OnFormClosing(e)
    End Sub

End Class
