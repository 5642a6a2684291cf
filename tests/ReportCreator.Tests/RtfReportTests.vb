' The RTF job: a template that is not a spreadsheet or OpenDocument file, with no Word to open it,
' is filled by CreazioneSchedaForm's RichTextBox engine.
Public Class RtfReportTests

    <Fact>
    Public Sub FillsGlobalAndPagedCodesOverTwoFiles()
        Dim folder = NewFolder()
        Dim template = Path.Combine(folder, "template.rtf")
        ' Two slots per page for the paged codes @5@ and @6@.
        File.WriteAllText(template, "{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}" & vbLf &
                          "\pard Title @1@\par" & vbLf &
                          "Item @5@/1@ price @6@/1@\par" & vbLf &
                          "Item @5@/2@ price @6@/2@\par" & vbLf &
                          "Code @2@\par" & vbLf & "}")
        ' Each row starts with its colour code (1124), which this template has no slot for.
        Dim script = WriteScript(folder, template, Path.Combine(folder, "report.doc"), Path.Combine(folder, "none.bmp"),
                                 "@1@", "ACME", "@2@", "Z9",
                                 "@1124@/1@", "255", "@5@/1@", "Bolt", "@6@/1@", "1.50",
                                 "@1124@/2@", "0", "@5@/2@", "Nut", "@6@/2@", "0.20",
                                 "@1124@/3@", "255", "@5@/3@", "Gear", "@6@/3@", "9.99")

        RunAndReadLog(script)

        ' A third row starts a second copy of the template: report1.doc and report2.doc, both RTF.
        Dim first = File.ReadAllText(Path.Combine(folder, "report1.doc"))
        Dim second = File.ReadAllText(Path.Combine(folder, "report2.doc"))
        Assert.StartsWith("{\rtf1", first)
        Assert.StartsWith("{\rtf1", second)
        ' A value is padded with spaces to the length of its code.
        Assert.Contains("Title ACME", first)
        Assert.Contains("Item Bolt   price 1.50  ", first)
        Assert.Contains("Item Nut    price 0.20  ", first)
        Assert.Contains("Code Z9 ", first)
        ' The global codes are filled again on the new copy, and its unused slot is blanked.
        Assert.Contains("Title ACME", second)
        Assert.Contains("Item Gear   price 9.99  ", second)
        Assert.Contains("Item        price       ", second)
        Assert.Contains("Code Z9 ", second)
        Assert.DoesNotContain("@", first & second)
        Directory.Delete(folder, True)
    End Sub

    ' The last pair of the script is the one that starts the next file.
    <Fact>
    Public Sub WritesTheLastPairWhenItStartsTheNextFile()
        Dim folder = NewFolder()
        Dim template = Path.Combine(folder, "template.rtf")
        File.WriteAllText(template, "{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}" & vbLf & "\pard Item @5@/1@\par" & vbLf & "Item @5@/2@\par" & vbLf & "}")

        RunAndReadLog(WriteScript(folder, template, Path.Combine(folder, "report.doc"), Path.Combine(folder, "none.bmp"), "@5@/1@", "Bolt", "@5@/2@", "Nut", "@5@/3@", "Gear"))

        Assert.Contains("Item Gear", File.ReadAllText(Path.Combine(folder, "report2.doc")))
        Directory.Delete(folder, True)
    End Sub

    ' The next file gets the note again, not its path.
    <Fact>
    Public Sub PutsTheNoteInTheNextFileToo()
        Dim folder = NewFolder()
        Dim template = Path.Combine(folder, "template.rtf")
        File.WriteAllText(template, "{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}" & vbLf & "\pard Item @5@/1@\par" & vbLf & "Note @1200@\par" & vbLf & "}")
        Dim note = Path.Combine(folder, "note.rtf")
        File.WriteAllText(note, "{\rtf1\ansi Handle with care\par}")

        RunAndReadLog(WriteScript(folder, template, Path.Combine(folder, "report.doc"), Path.Combine(folder, "none.bmp"), "@1200@", note, "@5@/1@", "Bolt", "@5@/2@", "Nut"))

        For Each report In {"report1.doc", "report2.doc"}
            Assert.Contains("Handle with care", File.ReadAllText(Path.Combine(folder, report)))
        Next
        Directory.Delete(folder, True)
    End Sub

End Class
