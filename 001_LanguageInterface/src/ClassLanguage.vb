Imports System.Windows.Forms

''' <summary>
''' Eine Sprache: die Texte je Schlüssel
''' </summary>
Public Class ClassLanguage

#Region "Fields"
    Private _Name As String
    Private _Texts As Dictionary(Of String, String)
#End Region

#Region "Properties"
    ''' <summary>
    ''' Name der Sprache (Dateiname ohne Endung)
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property
#End Region

#Region "Methods"
    Public Sub New(ByVal name As String, ByVal texts As Dictionary(Of String, String))
        _Name = name
        _Texts = texts
    End Sub

    ''' <summary>
    ''' Gibt den Text zum Schlüssel zurück, oder defaultValue, wenn der Schlüssel fehlt
    ''' </summary>
    Public Function GetValue(ByVal key As String, ByVal defaultValue As String) As String
        Dim value As String = Nothing
        If key IsNot Nothing AndAlso _Texts.TryGetValue(key, value) Then
            Return value
        End If
        Return defaultValue
    End Function

    ''' <summary>
    ''' Übersetzt das Control und alle Controls darunter nach ihren Tags
    ''' </summary>
    Public Sub CercaControlli(ByVal ctrl As Control)
        Translator_WinForms.Translate(ctrl)
    End Sub
#End Region

End Class
