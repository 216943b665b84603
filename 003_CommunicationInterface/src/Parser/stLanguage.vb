''' <summary>
''' A language the scale knows: code, description and the code page of its texts.
''' </summary>
Friend Structure stLanguage
    Public Code As String
    Public Description As String
    Public CodePage As Integer

    Public Sub New(ByVal Code As String, ByVal Description As String, ByVal CodePage As Integer)
        Me.Code = Code
        Me.Description = Description
        Me.CodePage = CodePage
    End Sub
End Structure
