Imports scWCFCommonIntf
Imports Xunit

Public Class LinkTests

    Private ReadOnly Settings As New clsCommonSettings

    Public Sub New()
        IO.File.Delete(AcadLog)
    End Sub

    Private Function LogAfterAcadEnded() As String()
        WaitForAcadToEnd()
        Return IO.File.ReadAllLines(AcadLog)
    End Function

    <Fact>
    Public Sub LinkStartsAcadOnANewChannelAndForwardsEveryCall()
        Dim oldChannel As String = Settings.SCIMTempPipeChannel

        Dim link As New clsWCFCommunicationLibrary
        link.SetVar("USERS1", "panel")
        Dim variable As String = link.GetVar("USERS1")
        link.AcadSendCommand("REGEN ")
        Dim inserted As Boolean = link.Insert(New List(Of String) From {"_.insert", "*c:/rcim_work/Side.dwg"})
        link.Vpoint()
        link.Rotate()
        link.HideACAD()
        link.ShowACAD()
        link.MinimizeWindow()
        link.MaximizeWindow()
        link.KillAcad()

        Assert.NotEqual(oldChannel, Settings.SCIMTempPipeChannel)
        Assert.Equal(Settings.SCIMTempPipeChannel, IO.File.ReadAllText(Settings.WCFFlagFileName))
        Assert.Equal("panel", variable)
        Assert.True(inserted)
        Assert.Equal({"AttemptContact", "SetVariable USERS1 panel", "GetVariable USERS1", "Command REGEN ", "Insert _.insert|*c:/rcim_work/Side.dwg", "VPoint", "Rotate",
                      "Visible False", "Visible True", "MinimizeWindow", "MaximizeWindow", "TerminateACAD"}, LogAfterAcadEnded())
    End Sub

    <Fact>
    Public Sub LinkFallsBackToTheOldestAcadPath()
        Dim standIn As String = Settings.CurrentAcadPath
        Dim acad1 As String = Settings.ACAD1
        Settings.CurrentAcadPath = standIn & ".missing"
        Settings.ACAD1 = standIn
        Try
            Dim link As New clsWCFCommunicationLibrary
            link.KillAcad()
        Finally
            Settings.CurrentAcadPath = standIn
            Settings.ACAD1 = acad1
        End Try

        Assert.Equal({"AttemptContact", "TerminateACAD"}, LogAfterAcadEnded())
    End Sub

    <Fact>
    Public Sub WithNoWCFNothingStartsAndVariablesAreBlank()
        Settings.NoWCF = True
        Try
            Dim link As New clsWCFCommunicationLibrary
            Assert.Equal({"", ""}, {link.GetVar("USERI3"), link.SetVar("USERI3", "1")})
        Finally
            Settings.NoWCF = False
        End Try

        Assert.Empty(Process.GetProcessesByName("acad"))
        Assert.False(IO.File.Exists(AcadLog))
    End Sub

    <Fact>
    Public Sub DiagnosticLogWritesEntriesToTheBraviNorSourceAndSwallowsFailures()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "ValnoTiaTests", Guid.NewGuid().ToString("N"))
        Settings.NoWCF = True
        Try
            Dim link As New clsWCFCommunicationLibrary
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & folder)
            link.GenerateEventLogEntry(enumLogSourceTypes.SCIMWCFDiagnostics, "Module", "Proc", "Message", EventLogEntryType.Warning, enumDiagnosticRecordType.SCIM_Event_ID.Application_Info)
            link.LogFuncEntry("OnExecute")
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:/dev/null/log")
            link.LogDiagnosticData("not written")
        Finally
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", Nothing)
            Settings.NoWCF = False
        End Try

        Dim entries As String() = IO.Directory.GetFiles(folder, "*.log", IO.SearchOption.AllDirectories).OrderBy(Function(f) f).Select(Function(f) IO.File.ReadAllText(f)).ToArray()
        Assert.Equal(2, entries.Length)
        Assert.All(entries, Sub(entry) Assert.Contains("Source: BraviNor Software Diagnostic Logs", entry))
        Assert.Contains("EntryType: 2", entries(0))
        Assert.Contains("SCIMWCFDiagnosticsMessage" & vbCrLf & "Module:Proc", entries(0))
        Assert.Contains("SCIMAppLog Event OnExecute has fired " & vbCrLf & "clsWCFCommunicationLibrary:LogFuncEntry", entries(1))
    End Sub

End Class
