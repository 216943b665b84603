Imports HotKeysInterface

''' <summary>
''' The hot-key control as a settings screen uses it: choices made on the control come out of
''' GetParameters, stored values go back on the control through SetParameters and Reload.
''' </summary>
Public Class UserControlConfigurationTests

    Private Shared Function Find(Of T As Control)(Owner As Control, Name As String) As T
        ' The search includes nested controls, and the (0) index throws when no control has the
        ' name.
        Return CType(Owner.Controls.Find(Name, True)(0), T)
    End Function

    Private Shared Function SelectedKey(Owner As Control) As String
        Dim Selected As String = ""
        For Each Item As ListViewItem In Find(Of ListView)(Owner, "ListViewKeys").Items
            ' The texts of all selected items are joined, so "" means nothing is selected.
            If Item.Selected Then Selected &= Item.Text
        Next
        Return Selected
    End Function

    <Fact>
    Public Sub GetParametersReturnsTheChoicesMadeOnTheControl()
        Using Form As New Form(), Control As New UserControlConfiguration()
            Form.Controls.Add(Control)
            Form.Show()
            Find(Of CheckBox)(Control, "CheckBoxUseHotKey").Checked = True
            ' The item at index 3 is expected to come out of GetParameters as Keys.F5.
            Find(Of ListView)(Control, "ListViewKeys").Items(3).Selected = True
            Find(Of RadioButton)(Control, "RadioButtonShift").Checked = True
            Find(Of RadioButton)(Control, "RadioButtonTAB").Checked = True
            Find(Of CheckBox)(Control, "CheckBoxUM").Checked = True

            ' GetParameters copies the choices made on the control into its properties.
            Control.GetParameters()

            Assert.True(Control.UseHotKeys)
            Assert.Equal(Keys.F5, Control.Key)
            Assert.Equal(Keys.Shift, Control.KeyModifier)
            Assert.Equal(vbTab, Control.Footer)
            Assert.True(Control.UseUM)
            ' The date box is never touched, so UseDateTime stays False.
            Assert.False(Control.UseDateTime)
        End Using
    End Sub

    <Fact>
    Public Sub GetParametersKeepsStoredValuesWhileHotKeysAreOff()
        ' This control has no host form. With the hot-key box unchecked, the Shift radio choice
        ' must not replace the stored Alt modifier or the CR footer.
        Using Control As New UserControlConfiguration()
            Control.KeyModifier = Keys.Alt
            Control.Footer = vbCr
            Find(Of RadioButton)(Control, "RadioButtonShift").Checked = True

            Control.GetParameters()

            Assert.False(Control.UseHotKeys)
            Assert.Equal(Keys.Alt, Control.KeyModifier)
            Assert.Equal(vbCr, Control.Footer)
        End Using
    End Sub

    <Fact>
    Public Sub SetParametersPutsStoredValuesBackOnTheControl()
        Using Form As New Form(), Control As New UserControlConfiguration()
            Form.Controls.Add(Control)
            Form.Show()
            Control.UseHotKeys = True
            Control.Key = Keys.F9
            Control.KeyModifier = Keys.LWin
            Control.Footer = vbCr
            Control.UseDateTime = True

            ' SetParameters works the other way round from GetParameters, pushing the properties
            ' onto the controls. LWin maps to RadioButtonWin and vbCr maps to RadioButtonCR.
            Control.SetParameters()

            ' EnableHotKeysManagement follows the UseHotKeys value that was set above.
            Assert.True(Control.EnableHotKeysManagement)
            Assert.Equal("F9", SelectedKey(Control))
            Assert.True(Find(Of RadioButton)(Control, "RadioButtonWin").Checked)
            Assert.True(Find(Of RadioButton)(Control, "RadioButtonCR").Checked)
            Assert.True(Find(Of CheckBox)(Control, "CheckBoxDate").Checked)
            Assert.False(Find(Of CheckBox)(Control, "CheckBoxUM").Checked)
        End Using
    End Sub

    <Fact>
    Public Sub SetParametersAndReloadApplyANoneModifierAndFooter_ReloadRefillsTheKeys()
        Using Form As New Form(), Control As New UserControlConfiguration()
            Form.Controls.Add(Control)
            Form.Show()
            Find(Of RadioButton)(Control, "RadioButtonAlt").Checked = True
            Control.Key = Keys.F12
            ' Keys.None and an empty footer map to RadioButtonNone and RadioButtonNoFooter.
            Control.KeyModifier = Keys.None
            Control.Footer = ""

            Control.SetParameters()
            Assert.True(Find(Of RadioButton)(Control, "RadioButtonNone").Checked)

            ' Alt is checked by hand after SetParameters. Reload must put None back from the
            ' stored value, refill the 11 keys and select F12 again.
            Find(Of RadioButton)(Control, "RadioButtonAlt").Checked = True
            Control.Reload()

            Assert.Equal(11, Find(Of ListView)(Control, "ListViewKeys").Items.Count)
            Assert.Equal("F12", SelectedKey(Control))
            Assert.True(Find(Of RadioButton)(Control, "RadioButtonNone").Checked)
            Assert.True(Find(Of RadioButton)(Control, "RadioButtonNoFooter").Checked)
        End Using
    End Sub

End Class
