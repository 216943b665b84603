''' <summary>
''' Hält die geladenen Sprachen, über die die Übersetzer die Texte suchen
''' </summary>
Public Module ModuleLanguage

    Private _Languages As ClassLanguages

    ''' <summary>
    ''' Die geladenen Sprachen; Nothing, solange keine gesetzt sind
    ''' </summary>
    Public Property Languages() As ClassLanguages
        Get
            Return _Languages
        End Get
        Set(ByVal value As ClassLanguages)
            _Languages = value
        End Set
    End Property

    ''' <summary>
    ''' Die ausgewählte Sprache der geladenen Sprachen
    ''' </summary>
    Public ReadOnly Property SelectedLanguage() As ClassLanguage
        Get
            If _Languages IsNot Nothing Then
                Return _Languages.SelectedLanguage
            End If
            Return Nothing
        End Get
    End Property

End Module
