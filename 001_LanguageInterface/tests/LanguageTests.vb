Imports System.IO
Imports LanguageInterface

''' <summary>
''' A language file is loaded and selected, and a screen is translated by the tags of its
''' controls, tool-strip items and context-menu items.
''' </summary>
Public Class LanguageTests

    ''' <summary>
    ''' Writes the lines to a file named Deutsch.txt in a new GUID-named temporary folder. The
    ''' language name comes from that file name, so the lookup below always asks for "Deutsch". The
    ''' module-wide ModuleLanguage.Languages is replaced, so each test sees only its own file's
    ''' texts.
    ''' </summary>
    Private Shared Function LoadAndSelect(ParamArray Lines() As String) As ClassLanguage
        Dim Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(Folder)
        Dim FileName As String = Path.Combine(Folder, "Deutsch.txt")
        ' The lines are written as UTF-8 because ClassLanguages.Load reads them back as UTF-8, so
        ' the umlauts in the texts survive the round trip.
        File.WriteAllLines(FileName, Lines, System.Text.Encoding.UTF8)
        ModuleLanguage.Languages = New ClassLanguages()
        ModuleLanguage.Languages.Load(FileName)
        Assert.True(ModuleLanguage.Languages.SelectLanguage("Deutsch"))
        Return ModuleLanguage.Languages.SelectedLanguage
    End Function

    <Fact>
    Public Sub TaggedTextsOfAFormAreTranslated()
        ' These keys reach three kinds of target: a control's Tag, a top-level and a nested
        ' ToolStripMenuItem's Tag, and a context-menu item's Tag.
        Dim Language As ClassLanguage = LoadAndSelect("LBL1=Wägezelle", "MNU1=Datei", "MNU2=Öffnen", "CTX1=Löschen")
        Using Form As New Form()
            Dim Tagged As New Label With {.Text = "Load cell", .Tag = "LBL1"}
            Dim Untagged As New Button With {.Text = "OK"}
            Dim Menu As New MenuStrip()
            Dim FileItem As New ToolStripMenuItem("File") With {.Tag = "MNU1"}
            FileItem.DropDownItems.Add(New ToolStripMenuItem("Open") With {.Tag = "MNU2"})
            Menu.Items.Add(FileItem)
            Untagged.ContextMenuStrip = New ContextMenuStrip()
            Untagged.ContextMenuStrip.Items.Add(New ToolStripMenuItem("Delete") With {.Tag = "CTX1"})
            ' Untagged items and controls are the counter-check: the asserts expect "Copy" and
            ' "OK" unchanged.
            Untagged.ContextMenuStrip.Items.Add(New ToolStripMenuItem("Copy"))
            Form.Controls.AddRange(New Control() {Tagged, Untagged, Menu})

            Language.CercaControlli(Form)

            Assert.Equal("Wägezelle", Tagged.Text)
            Assert.Equal("Datei", FileItem.Text)
            Assert.Equal("Öffnen", FileItem.DropDownItems(0).Text)
            Assert.Equal("Löschen", Untagged.ContextMenuStrip.Items(0).Text)
            Assert.Equal("Copy", Untagged.ContextMenuStrip.Items(1).Text)
            Assert.Equal("OK", Untagged.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AMissingKeyKeepsItsText()
        ' The file holds only CMM0002, so both the label's tag CMM0003 and the key CMM0004 are
        ' missing.
        Dim Language As ClassLanguage = LoadAndSelect("CMM0002=Waage")
        Using Form As New Form()
            Dim Unknown As New Label With {.Text = "Connection", .Tag = "CMM0003"}
            Form.Controls.Add(Unknown)

            Language.CercaControlli(Form)

            Assert.Equal("Connection", Unknown.Text)
            ' GetValue returns the default only for a missing key. For a present key the file's
            ' text wins over any default given.
            Assert.Equal("State", Language.GetValue("CMM0004", "State"))
            Assert.Equal("Waage", Language.GetValue("CMM0002", "Scale"))
        End Using
    End Sub

End Class
