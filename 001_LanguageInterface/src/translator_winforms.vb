Imports System.Windows.Forms

''' <summary>
''' Ermöglicht die Übersetzung von Winforms Ui Elemente
''' </summary>
Public Class Translator_WinForms


    ''' <summary>
    ''' Gibt die Tanslation zurück, wobei die übergabe als String erfolgen muß
    ''' </summary>
    Private Shared Function getTranslation(ByVal tag As Object, ByVal defaultValue As String) As Object
        ' Only String tags are looked up; other tags or no loaded languages keep the default.
        If Not Languages Is Nothing AndAlso TypeOf (tag) Is String Then
            Return Languages.SelectedLanguage.GetValue(CStr(tag), defaultValue)
        End If
        Return defaultValue
    End Function


    ''' <summary>
    ''' Führt die Übersetzung von Dialogen im Detail durch
    ''' </summary>
    Public Overloads Shared Sub Translate(ByRef ctrl As Control)

        ctrl.Text = getTranslation(ctrl.Tag, ctrl.Text.ToString)
        GetVisualTreeInfo(ctrl)
    End Sub


    ''' <summary>
    ''' Geht das Visual-Debugging durch um die Controls zu bekommen.
    ''' </summary>
    Private Shared Sub GetVisualTreeInfo(ByVal element As Control)

        ' Check to make sure we are not referencing a null object
        If element Is Nothing Then
            Throw New ArgumentNullException("element", "Element is null !")
        End If
        '' Loop through all the children in the visual tree
        GetControlsList(element)

    End Sub


    ''' <summary>
    ''' Durchsucht das Visuelle Tree Element ob eine Tag-Eigenschaft vorhanden ist, und konvertiert diese
    ''' </summary>
    Private Shared Sub GetControlsList(ByVal control As Control)

        ' Only Controls are iterated; ToolStrip items and attached context menus are not
        ' controls and are handled below.
        For i As Integer = 0 To control.Controls.Count - 1
            ' Retrieve the visual object
            Dim Child As Control
            Child = control.Controls(i)

            ' Tag is read as ToString, so any non-empty tag value serves as key for controls.
            Dim myTag As String = PropertyManager.getProperty(Child, "Tag")
            If myTag.Trim.Length > 0 Then
                Dim newText As String = String.Empty
                If PropertyManager.HasProperty(Child, "Text") Then
                    newText = getTranslation(myTag, PropertyManager.getProperty(Child, "Text"))
                    PropertyManager.setProperty(Child, "Text", newText)
                End If
            End If


            ' MenuStrip and ContextMenuStrip derive from ToolStrip, so the cast holds for all
            ' three.
            If TypeOf (Child) Is ToolStrip OrElse TypeOf (Child) Is MenuStrip OrElse TypeOf (Child) Is ContextMenuStrip Then
                Dim myTs As ToolStrip = CType(Child, ToolStrip)
                For Each itm As ToolStripItem In myTs.Items
                    Translate_ToolStripItem(itm)
                Next
            End If

            ' A context menu shared by several controls is translated once per owner; the
            ' lookup uses tags, not current text, so repeats keep the same result.
            If Not Child.ContextMenuStrip Is Nothing Then
                For Each itm As ToolStripItem In Child.ContextMenuStrip.Items
                    Translate_ToolStripItem(itm)
                Next
            End If

            If Child.Controls.Count > 0 Then
                GetControlsList(Child)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Übersetzt Toolstripmenüpunkte
    ''' </summary>
    Private Shared Sub Translate_ToolStripDropDownItem(ByRef myCtl As System.Windows.Forms.ToolStripDropDownItem)
        ' Nested entries are visited only as ToolStripDropDownItem; the item's own text is set
        ' after its subtree.
        For Each itm As System.Windows.Forms.ToolStripItem In myCtl.DropDownItems
            If TypeOf (itm) Is ToolStripDropDownItem Then
                Translate_ToolStripDropDownItem(CType(itm, ToolStripDropDownItem))
            End If
        Next
        ' Here the tag must itself be a String, unlike the control path above.
        myCtl.Text = getTranslation(myCtl.Tag, myCtl.Text)
    End Sub

    ''' <summary>
    ''' Übersetzugn von einzelnem ToolstripItem
    ''' </summary>
    Private Shared Sub Translate_ToolStripItem(ByRef item As System.Windows.Forms.ToolStripItem)
        If TypeOf (item) Is ToolStripDropDownItem Then
            Translate_ToolStripDropDownItem(CType(item, ToolStripDropDownItem))
        Else
            item.Text = getTranslation(item.Tag, item.Text)
        End If

    End Sub


End Class
