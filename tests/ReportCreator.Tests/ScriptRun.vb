' Shared by the report tests: a fresh folder for a job's files, its script, and a run of the program
' as README starts it (one job a process, as the program expects), with what it logged meanwhile into
' its own folder (log_reports.txt beside ReportCreator.exe).
Friend Module ScriptRun

    ' The folder that My.Application.Info.DirectoryPath gives the program: its log and its tmp folder.
    Friend ReadOnly Property ProgramFolder As String
        Get
            Return AppDomain.CurrentDomain.BaseDirectory
        End Get
    End Property

    Friend Function NewFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "reportcreator" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Friend Function WriteScript(ByVal folder As String, ByVal ParamArray lines() As String) As String
        Dim script = Path.Combine(folder, "script")
        File.WriteAllLines(script, lines)
        Return script
    End Function

    ' Runs "mono ReportCreator.exe <script>", under the given language if one is given (LANG, such
    ' as "it_IT.UTF-8"), and returns the log lines it wrote.
    Friend Function RunAndReadLog(ByVal script As String, Optional ByVal language As String = Nothing) As String
        Dim logFile = Path.Combine(ProgramFolder, "log_reports.txt")
        Dim before = If(File.Exists(logFile), File.ReadAllText(logFile).Length, 0)
        Dim start As New Diagnostics.ProcessStartInfo("mono", """" & Path.Combine(ProgramFolder, "ReportCreator.exe") & """ """ & script & """")
        start.UseShellExecute = False
        If language IsNot Nothing Then start.EnvironmentVariables("LANG") = language
        Using program = Diagnostics.Process.Start(start)
            Assert.True(program.WaitForExit(60000), "ReportCreator did not end")
        End Using
        Return If(File.Exists(logFile), File.ReadAllText(logFile).Substring(before), "")
    End Function

End Module
