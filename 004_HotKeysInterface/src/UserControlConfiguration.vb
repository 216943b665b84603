' Lets the user pick a hot key (F2 to F12 from a list), an optional modifier, a footer string and
' two extra-data flags, and copies those choices between the controls and public properties.
' LoadData fills the key list and sets the defaults when the control is built. The selection
' handler writes Key directly as rows are picked, while GetParameters copies the other choices
' into the properties. SetParameters or Reload push the properties back onto the controls. The
' properties are plain storage, so callers must call GetParameters before reading them and set
' them before calling SetParameters or Reload; the Description-tagged text properties only relabel
' child controls.
Imports System.ComponentModel

''' <summary>
''' This user control manages general hot keys.
''' </summary>
Public Class UserControlConfiguration

    ''' <summary>
    ''' Set by the path-taking constructor, after LoadData has run.
    ''' </summary>
    Public Property SerializableConfigurationFilePath As String = Nothing
    Public Property EnableHotKeys As Boolean
    ''' <summary>
    ''' Filled from the use-hot-key check box by GetParameters; the settings below it are only
    ''' refreshed from the controls when this ends up True.
    ''' </summary>
    Public Property UseHotKeys As Boolean = False
    ''' <summary>
    ''' Unlike the other settings, Key is written straight from the list's selection handler rather
    ''' than by GetParameters; Keys.None means no row is selected.
    ''' </summary>
    Public Property Key As Keys = Keys.None
    ''' <summary>
    ''' One of None, Alt, Control, Shift or LWin, as mapped from the radio buttons in GetParameters.
    ''' </summary>
    Public Property KeyModifier As Keys = Keys.None
    ''' <summary>
    ''' Holds the chosen separator text: vbCr, vbCrLf, vbTab or an empty string for no footer.
    ''' </summary>
    Public Property Footer As String = String.Empty
    Public Property UseUM As Boolean = False
    Public Property UseDateTime As Boolean = False

    ''' <summary>
    ''' Enable or not the hot key feature.
    ''' </summary>
    ''' <value>True, enable hot key management</value>
    ''' <returns>Whether hot key management is enabled or not</returns>
    Public Property EnableHotKeysManagement() As Boolean
        Get
            ' Reads the check box directly, so the value is always current, unlike UseHotKeys,
            ' which only changes in GetParameters.
            Return CheckBoxUseHotKey.Checked
        End Get
        Set(ByVal value As Boolean)
            ' Changing the check box raises its CheckedChanged handler, which shows or hides the
            ' key, footer and extras group boxes.
            CheckBoxUseHotKey.Checked = value
        End Set
    End Property

    <Description("Sets the text for hot keys configuration groupbox.")> _
    Public Property GroupBoxHotKeyConfiguration_Text() As String
        Get
            Return GroupBoxHotKeyConfiguration.Text
        End Get
        Set(ByVal value As String)
            GroupBoxHotKeyConfiguration.Text = value
        End Set
    End Property

    <Description("Sets the text for hot keys groupboxes.")> _
    Public Property GroupBoxKeys_Text() As String
        Get
            Return GroupBoxKeysMain.Text
        End Get
        Set(ByVal value As String)
            ' Both key group boxes share one caption; the getter reports only the main one.
            GroupBoxKeysMain.Text = value
            GroupBoxKeys.Text = value
        End Set
    End Property

    <Description("Sets the text for hot key modifiers groupbox.")> _
    Public Property GroupBoxControlKeys_Text() As String
        Get
            Return GroupBoxKeyModifiers.Text
        End Get
        Set(ByVal value As String)
            GroupBoxKeyModifiers.Text = value
        End Set
    End Property

    <Description("Sets the text for footer groupbox.")> _
    Public Property GroupBoxFooter_Text() As String
        Get
            Return GroupBoxFooter.Text
        End Get
        Set(ByVal value As String)
            GroupBoxFooter.Text = value
        End Set
    End Property

    <Description("Sets the text for extra data groupbox text.")> _
    Public Property GroupBoxExtras_Text() As String
        Get
            Return GroupBoxExtras.Text
        End Get
        Set(ByVal value As String)
            GroupBoxExtras.Text = value
        End Set
    End Property

    <Description("Sets the text for available key listview column header text.")> _
    Public Property AvailableHotKeysList_Text() As String
        Get
            ' Returns Nothing when the list or its first column is absent, and the setter quietly
            ' does nothing in the same cases.
            If Not ListViewKeys Is Nothing Then
                If ListViewKeys.Columns.Count > 0 Then
                    Return ListViewKeys.Columns(0).Text
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As String)
            If Not ListViewKeys Is Nothing Then
                If ListViewKeys.Columns.Count > 0 Then
                    ListViewKeys.Columns(0).Text = value
                End If
            End If
        End Set
    End Property

    <Description("Sets the text for Hot Key None.")> _
    Public Property HotKeyModifierNone_Text() As String
        Get
            Return RadioButtonNone.Text
        End Get
        Set(ByVal value As String)
            RadioButtonNone.Text = value
        End Set
    End Property

    <Description("Sets the text for Hot Key Modifier Alt.")> _
    Public Property HotKeyModifierAlt_Text() As String
        Get
            Return RadioButtonAlt.Text
        End Get
        Set(ByVal value As String)
            RadioButtonAlt.Text = value
        End Set
    End Property

    <Description("Sets the text for Hot Key Modifier Control.")> _
    Public Property HotKeyModifierControl_Text() As String
        Get
            Return RadioButtonControl.Text
        End Get
        Set(ByVal value As String)
            RadioButtonControl.Text = value
        End Set
    End Property

    <Description("Sets the text for Hot Key Modifier Shift.")> _
    Public Property HotKeyModifierShift_Text() As String
        Get
            Return RadioButtonShift.Text
        End Get
        Set(ByVal value As String)
            RadioButtonShift.Text = value
        End Set
    End Property

    <Description("Sets the text for Hot Key Modifier Win.")> _
    Public Property HotKeyModifierWin_Text() As String
        Get
            Return RadioButtonWin.Text
        End Get
        Set(ByVal value As String)
            RadioButtonWin.Text = value
        End Set
    End Property

    <Description("Sets the text for Footer None.")> _
    Public Property NoFooter_Text() As String
        Get
            Return RadioButtonNoFooter.Text
        End Get
        Set(ByVal value As String)
            RadioButtonNoFooter.Text = value
        End Set
    End Property

    <Description("Sets the text for extra data um.")> _
    Public Property ExtraDataUM_Text() As String
        Get
            Return CheckBoxUM.Text
        End Get
        Set(ByVal value As String)
            CheckBoxUM.Text = value
        End Set
    End Property

    <Description("Sets the text for extra data date and time.")> _
    Public Property ExtraDataDateAndTime_Text() As String
        Get
            Return CheckBoxDate.Text
        End Get
        Set(ByVal value As String)
            CheckBoxDate.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Initialization.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' LoadData fills the key list and resets the controls to their defaults; no stored
        ' settings reach the controls until SetParameters or Reload is called.
        LoadData()
    End Sub

    ''' <summary>
    ''' Constructor for a new class instance.
    ''' </summary>
    ''' <param name="ConfigurationPath">The full path to the configuration file.</param>
    Public Sub New(ConfigurationPath As String)
        InitializeComponent()
        LoadData()
        ' The path is only stored; no file is read here.
        SerializableConfigurationFilePath = ConfigurationPath
    End Sub

    Private Sub CheckBoxUseHotKey_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxUseHotKey.CheckedChanged

        ' The three groups follow the check box; CheckedChanged only fires when the checked state
        ' actually changes.
        GroupBoxKeysMain.Visible = CheckBoxUseHotKey.Checked
        GroupBoxFooter.Visible = CheckBoxUseHotKey.Checked
        GroupBoxExtras.Visible = CheckBoxUseHotKey.Checked

    End Sub

    Private Sub ListViewKeys_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles ListViewKeys.ItemSelectionChanged

        Dim lvi As ListViewItem = Nothing

        If Not e.Item Is Nothing Then

            Try

                ' This handler runs for deselection as well as selection: a selected item gives
                ' Key its Tag (the Keys value stored when the list was filled), a deselected one
                ' leaves no key.
                Me.Key = If(e.IsSelected, e.Item.Tag, Keys.None)

                For Each lvi In ListViewKeys.Items
                    If Not lvi Is Nothing Then
                        lvi.BackColor = Color.White
                    End If
                Next

                ' The other rows were just reset to white, so only this row, when selected, shows
                ' the control colour.
                If e.IsSelected Then e.Item.BackColor = Color.FromKnownColor(KnownColor.Control)

            Catch ex As Exception

                ' On any failure the selection state is dropped: Key returns to None and all
                ' highlights are cleared, so the colours don't suggest a chosen key.
                Me.Key = Keys.None

                For Each lvi In ListViewKeys.Items
                    If Not lvi Is Nothing Then
                        lvi.BackColor = Color.White
                    End If
                Next

            Finally

                lvi = Nothing

            End Try

        End If

    End Sub

    Private Sub LoadData()

        Dim ObjKeys As Keys = Keys.None
        Dim lvi As ListViewItem = Nothing

        ' Unchecking here hides the option groups through CheckedChanged when the box was checked;
        ' if it is already unchecked, no event runs.
        CheckBoxUseHotKey.Checked = False

        Try

            ' F2 through F12 are consecutive Keys values, so this yields eleven rows, e.g. text
            ' "F5" with Tag Keys.F5; F1 is not offered. Rows are appended without clearing, which
            ' is why only the constructors call this.
            For ObjKeys = Keys.F2 To Keys.F12

                lvi = New ListViewItem(ObjKeys.ToString)
                lvi.Tag = ObjKeys
                Me.ListViewKeys.Items.Add(lvi)

                lvi = Nothing

            Next

        Catch ex As Exception

            ' A failure only goes to the debug output, so the list may be partly filled.
            Debug.WriteLine(ex.Message)

        Finally

            ObjKeys = Keys.None
            lvi = Nothing

        End Try

        ' Defaults are no modifier, a CR+LF footer and both extras off; GetParameters reports
        ' these unless the user changes them.
        RadioButtonNone.Checked = True
        RadioButtonCRLF.Checked = True
        CheckBoxUM.Checked = False
        CheckBoxDate.Checked = False

    End Sub

    ''' <summary>
    ''' Gets the current programmed values from the GUI.
    ''' </summary>
    Public Sub GetParameters()

        Try

            Me.UseHotKeys = CheckBoxUseHotKey.Checked

            ' When hot keys are off, the modifier, footer and extras keep the values they already
            ' held; only UseHotKeys changes.
            If Me.UseHotKeys Then

                ' Each radio button is tested in turn; if none is checked, the previous modifier
                ' stays. Key is not read here because the selection handler already keeps it
                ' current.
                If RadioButtonNone.Checked Then
                    Me.KeyModifier = Keys.None
                End If
                If RadioButtonAlt.Checked Then
                    Me.KeyModifier = Keys.Alt
                End If
                If RadioButtonControl.Checked Then
                    Me.KeyModifier = Keys.Control
                End If
                If RadioButtonShift.Checked Then
                    Me.KeyModifier = Keys.Shift
                End If
                If RadioButtonWin.Checked Then
                    ' The Win choice is stored as the left Windows key.
                    Me.KeyModifier = Keys.LWin
                End If

                ' Example: with RadioButtonCRLF checked, Footer becomes vbCrLf, the two characters
                ' carriage return and line feed.
                If RadioButtonCR.Checked Then
                    Me.Footer = vbCr
                End If
                If RadioButtonCRLF.Checked Then
                    Me.Footer = vbCrLf
                End If
                If RadioButtonTAB.Checked Then
                    Me.Footer = vbTab
                End If
                If RadioButtonNoFooter.Checked Then
                    Me.Footer = ""
                End If

                Me.UseUM = CheckBoxUM.Checked
                Me.UseDateTime = CheckBoxDate.Checked

            End If

        Catch ex As Exception

            ' Errors are only written to the debug output, so the properties may be left partly
            ' updated.
            Debug.WriteLine(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Loads the values to the GUI.
    ''' </summary>
    Public Sub SetParameters()

        Try

            ' Restoring the check box also shows or hides the option groups through
            ' CheckedChanged.
            CheckBoxUseHotKey.Checked = Me.UseHotKeys

            ' With Key set to None, the list is left as it is, so a row selected earlier stays
            ' selected.
            If Not Me.Key = Keys.None Then

                Dim lvi As ListViewItem = Nothing

                For Each lvi In ListViewKeys.Items
                    ' Tags hold Keys values, so CInt compares their numbers; e.g. Key F5 matches
                    ' the F5 row. Selecting it goes through normal ListView selection, so the
                    ' selection handler can recolour the row and set Key again.
                    If CInt(lvi.Tag) = Me.Key Then
                        lvi.Selected = True
                        lvi.Focused = True
                    End If
                Next

                lvi = Nothing

            End If

            ' Every stored modifier, None included, checks its radio button.
            Select Case Me.KeyModifier
                Case Keys.None
                    RadioButtonNone.Checked = True
                Case Keys.Alt
                    RadioButtonAlt.Checked = True
                Case Keys.Control
                    RadioButtonControl.Checked = True
                Case Keys.Shift
                    RadioButtonShift.Checked = True
                Case Keys.LWin
                    RadioButtonWin.Checked = True
            End Select

            ' A Nothing footer leaves the footer radio buttons unchanged, and so does a string
            ' that matches none of the four cases.
            If Not Me.Footer Is Nothing Then
                Select Case Me.Footer
                    Case vbCr
                        RadioButtonCR.Checked = True
                    Case vbCrLf
                        RadioButtonCRLF.Checked = True
                    Case vbTab
                        RadioButtonTAB.Checked = True
                    Case ""
                        RadioButtonNoFooter.Checked = True
                End Select
            End If

            CheckBoxUM.Checked = Me.UseUM
            CheckBoxDate.Checked = Me.UseDateTime

        Catch ex As Exception

            Debug.WriteLine(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Reloads the configuration.
    ''' </summary>
    Public Sub Reload()

        Try

            Dim lvi As ListViewItem = Nothing
            Dim ObjKeys As Keys = Keys.None

            ' The list is rebuilt from scratch, so Reload can run any number of times without
            ' duplicating rows.
            If ListViewKeys.Items.Count > 0 Then
                ListViewKeys.Items.Clear()
            End If

            ObjKeys = Keys.F2
            ' The test sits at the bottom, but F2 is already within range, so the body runs for F2
            ' through F12 and stops once ObjKeys passes F12. A row matching Key is selected as
            ' soon as it is added.
            Do
                lvi = New ListViewItem(ObjKeys.ToString)
                lvi.Tag = ObjKeys
                Me.ListViewKeys.Items.Add(lvi)
                If CInt(lvi.Tag) = Me.Key Then
                    lvi.Selected = True
                    lvi.Focused = True
                End If
                lvi = Nothing
                ObjKeys += 1
            Loop While ObjKeys <= Keys.F12

            ObjKeys = Keys.None

            ' As in SetParameters, a None modifier is applied here. Footer is matched without a
            ' Nothing check: VB string comparison treats Nothing as "", so a Nothing footer checks
            ' NONE.
            Select Case Me.KeyModifier
                Case Keys.None
                    RadioButtonNone.Checked = True
                Case Keys.Alt
                    RadioButtonAlt.Checked = True
                Case Keys.Control
                    RadioButtonControl.Checked = True
                Case Keys.Shift
                    RadioButtonShift.Checked = True
                Case Keys.LWin
                    RadioButtonWin.Checked = True
            End Select

            Select Case Me.Footer
                Case vbCr
                    RadioButtonCR.Checked = True
                Case vbCrLf
                    RadioButtonCRLF.Checked = True
                Case vbTab
                    RadioButtonTAB.Checked = True
                Case ""
                    RadioButtonNoFooter.Checked = True
            End Select

            ' Unlike SetParameters, Reload leaves the use-hot-key check box untouched.
            CheckBoxUM.Checked = Me.UseUM
            CheckBoxDate.Checked = Me.UseDateTime

        Catch ex As Exception

            Debug.WriteLine(ex.Message)

        End Try

    End Sub

End Class
