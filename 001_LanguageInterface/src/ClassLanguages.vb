Imports System.IO

''' <summary>
''' Die geladenen Sprachen und die ausgewählte Sprache
''' </summary>
Public Class ClassLanguages

#Region "Fields"
    Private _Languages As New List(Of ClassLanguage)
    Private _SelectedLanguage As ClassLanguage
#End Region

#Region "Properties"
    ''' <summary>
    ''' Die ausgewählte Sprache; Nothing, solange keine ausgewählt ist
    ''' </summary>
    Public ReadOnly Property SelectedLanguage() As ClassLanguage
        Get
            Return _SelectedLanguage
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Lädt eine Sprache aus einer Datei (UTF-8, eine Zeile je Text: KEY=Text) und fügt sie hinzu.
    ''' Der Name der Sprache ist der Dateiname ohne Endung.
    ''' </summary>
    Public Function Load(ByVal fileName As String) As ClassLanguage
        Dim texts As New Dictionary(Of String, String)
        For Each line As String In File.ReadAllLines(fileName, System.Text.Encoding.UTF8)
            Dim pos As Integer = line.IndexOf("="c)
            If pos > 0 Then
                texts(line.Substring(0, pos).Trim) = line.Substring(pos + 1)
            End If
        Next
        Dim language As New ClassLanguage(Path.GetFileNameWithoutExtension(fileName), texts)
        _Languages.Add(language)
        Return language
    End Function

    ''' <summary>
    ''' Wählt die geladene Sprache mit diesem Namen aus
    ''' </summary>
    Public Function SelectLanguage(ByVal name As String) As Boolean
        For Each language As ClassLanguage In _Languages
            If String.Equals(language.Name, name, StringComparison.OrdinalIgnoreCase) Then
                _SelectedLanguage = language
                Return True
            End If
        Next
        Return False
    End Function
#End Region

End Class
