' What every job goes through in CaricaScheda: reading the script, logging its errors, and clearing
' old files out of the program's tmp folder.
Public Class CaricaSchedaTests

    <Fact>
    Public Sub MissingScriptIsLogged()
        Dim log = RunAndReadLog(Path.Combine(ProgramFolder, "missing"))

        Assert.Contains("[CaricaScheda] - Line 0 - 53 - ", log)
    End Sub

    <Fact>
    Public Sub ScriptWithoutOutputLineIsLoggedAndWritesNothing()
        Dim folder = NewFolder()
        ' With only a template line, the script has no output line, so reading it runs past its
        ' end.
        Dim script = WriteScript(folder, Path.Combine(folder, "template.rtf"))

        Dim log = RunAndReadLog(script)

        Assert.Contains("[CaricaScheda] - Line 0 - ", log)
        Assert.Contains("Input past end of file", log)
        ' The folder must hold only the script afterwards, so no output file was written.
        Assert.Equal({script}, Directory.GetFiles(folder))
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub PdfOutputInABackslashFolderGoesOnPastTheRegistry()
        Dim folder = NewFolder()
        Dim template = Path.Combine(folder, "template.rtf")
        File.WriteAllText(template, "{\rtf1\ansi Title @1@\par}")
        ' A backslash in a .pdf output name makes the program set PDFCreator's registry keys first.
        Dim output = Path.Combine(folder, "report.pdf").Replace("/", "\")

        Dim log = RunAndReadLog(WriteScript(folder, template, output, Path.Combine(folder, "none.bmp"), "@1@", "ACME"))

        ' No CaricaScheda entry in the log means the run got past the registry step without an
        ' error.
        Assert.DoesNotContain("[CaricaScheda] ", log)
        Assert.Contains("Title ACME", File.ReadAllText(Path.Combine(folder, "report.pdf")))
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub DeletesTmpFilesOlderThanSixHours()
        Dim tmp = Path.Combine(ProgramFolder, "tmp")
        Directory.CreateDirectory(tmp)
        Dim oldFile = Path.Combine(tmp, "old.doc")
        Dim newFile = Path.Combine(tmp, "new.doc")
        File.WriteAllText(oldFile, "")
        ' Eight hours old is past the six-hour limit; the new file keeps the current time and must
        ' survive.
        File.SetLastWriteTime(oldFile, Now.AddHours(-8))
        File.WriteAllText(newFile, "")
        Dim folder = NewFolder()

        ' The run's log goes unchecked here; only the clean-up of tmp is tested.
        RunAndReadLog(WriteScript(folder, Path.Combine(folder, "template.rtf"), Path.Combine(folder, "report.doc")))

        Assert.False(File.Exists(oldFile))
        Assert.True(File.Exists(newFile))
        Directory.Delete(folder, True)
    End Sub

End Class
