''' <summary>
''' Host of the scales list and the hot-key settings. Scales are read from and saved to
''' Configuration\ComConfig\Scales beside this program. An optional argument names a language file
''' (one KEY=Text a line) that translates the window.
''' Start: MONO_IOMAP=all mono ScalesHost.exe [Languages/Italiano.txt]
''' </summary>
Module ModuleMain

    <STAThread()>
    Public Sub Main(ByVal Args() As String)
        Application.EnableVisualStyles()
        Try
            If Args.Length > 0 Then
                Dim _Languages As New LanguageInterface.ClassLanguages
                Dim _Language As LanguageInterface.ClassLanguage = _Languages.Load(Args(0))
                _Languages.SelectLanguage(_Language.Name)
                LanguageInterface.ModuleLanguage.Languages = _Languages
            End If
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try
        Application.Run(New FormHost)
    End Sub

End Module
