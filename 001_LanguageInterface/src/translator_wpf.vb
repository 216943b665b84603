Imports System.Reflection
Imports System.Windows
Imports System.Windows.Media
''' <summary>
''' Ermöglicht die Übersetzung von WPF Ui Elemente
''' </summary>
Public Class Translator_WPF


    ''' <summary>
    ''' Gibt die Tanslation zurück, wobei die übergabe als String erfolgen muß
    ''' </summary>
    Private Shared Function getTranslation(ByVal tag As Object, ByVal defaultValue As String) As Object
        ' Only String tags are looked up; any other tag, or no loaded languages, keeps the
        ' default text.
        If Not ModuleLanguage.Languages Is Nothing AndAlso TypeOf (tag) Is String Then
            Return SelectedLanguage.GetValue(CStr(tag), defaultValue)
        End If
        Return defaultValue
    End Function


    ''' <summary>
    ''' Führt die Übersetzung von Dialogen im Detail durch
    ''' </summary>
    Public Overloads Shared Sub Translate(ByRef window As System.Windows.Window)

        window.Title = getTranslation(window.Tag, window.Title.ToString)
        GetVisualTreeInfo(window)
    End Sub

    ''' <summary>
    '''  Führt die Übersetzung von UserControls durch
    ''' </summary>
    Public Overloads Shared Sub Translate(ByRef window As System.Windows.Controls.UserControl)

        GetVisualTreeInfo(window)
    End Sub

    ''' <summary>
    ''' Geht das Visual-Debugging durch um die Controls zu bekommen.
    ''' </summary>
    Public Shared Sub GetVisualTreeInfo(ByVal element As Media.Visual)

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
    Private Shared Sub GetControlsList(ByVal control As Media.Visual)

        ' Walks the visual tree, so elements not yet part of it when this runs are not
        ' reached.
        For i As Integer = 0 To Media.VisualTreeHelper.GetChildrenCount(control) - 1
            ' Retrieve the visual object
            Dim Child As Media.Visual
            Child = CType(Media.VisualTreeHelper.GetChild(control, i), Media.Visual)

            ' The tag is read through ToString, so a non-string tag still becomes a lookup key
            ' here.
            Dim myTag As String = PropertyManager.getProperty(Child, "Tag")
            If myTag.Trim.Length > 0 Then
                Dim newText As String = String.Empty
                ' Only elements with a Content property are changed, and only when the tag
                ' gives a text other than the current Content's, so an image or panel stays.
                If PropertyManager.HasProperty(Child, "Content") Then
                    Dim oldText As String = PropertyManager.getProperty(Child, "Content")
                    newText = getTranslation(myTag, oldText)
                    If newText <> oldText Then PropertyManager.setProperty(Child, "Content", newText)
                End If
            End If

            ' Recursion continues below every child, whether or not it was translated.
            If Media.VisualTreeHelper.GetChildrenCount(Child) > 0 Then
                GetControlsList(Child)
            End If
        Next
    End Sub


End Class
