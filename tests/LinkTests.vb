Imports scWCFCommonIntf
Imports Xunit

''' <summary>
''' Each test drives clsWCFCommunicationLibrary against an acad program and checks, through the log
''' at AcadLog, which calls reached that program and in what order.
''' </summary>
Public Class LinkTests

    ''' <summary>
    ''' The tests read and change these settings, and each value a test sets directly is put back in
    ''' a Finally block, so later tests see the original paths and NoWCF flag.
    ''' </summary>
    Private ReadOnly Settings As New clsCommonSettings

    Public Sub New()
        ' xUnit builds a new instance for every test, so each test starts with no log; the NoWCF
        ' test depends on the file being absent.
        IO.File.Delete(AcadLog)
    End Sub

    Private Function LogAfterAcadEnded() As String()
        ' The log is read only once no acad process remains, so the program's last lines, such as
        ' TerminateACAD, are already in the file.
        WaitForAcadToEnd()
        Return IO.File.ReadAllLines(AcadLog)
    End Function

    <Fact>
    Public Sub LinkStartsAcadOnANewChannelAndForwardsEveryCall()
        ' Kept to show that constructing the link picks a fresh channel rather than reusing the
        ' stored one.
        Dim oldChannel As String = Settings.SCIMTempPipeChannel

        ' Constructing the link is what starts acad, which logs AttemptContact before any of the
        ' calls below.
        Dim link As New clsWCFCommunicationLibrary
        link.SetVar("USERS1", "panel")
        Dim variable As String = link.GetVar("USERS1")
        link.AcadSendCommand("REGEN ")
        ' The list entries reach acad joined by "|", as the expected Insert line shows.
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
        ' HideACAD and ShowACAD arrive as Visible False and Visible True; every call appears once,
        ' in the order it was made.
        Assert.Equal({"AttemptContact", "SetVariable USERS1 panel", "GetVariable USERS1", "Command REGEN ", "Insert _.insert|*c:/rcim_work/Side.dwg", "VPoint", "Rotate",
                      "Visible False", "Visible True", "MinimizeWindow", "MaximizeWindow", "TerminateACAD"}, LogAfterAcadEnded())
    End Sub

    <Fact>
    Public Sub LinkFallsBackToTheOldestAcadPathThenToTheInstallFolderAndAsksAtOnceWhenNoneIsThere()
        ' CurrentAcadPath starts out pointing at a working acad, which the test reuses as the
        ' program to be found and restores at the end.
        Dim standIn As String = Settings.CurrentAcadPath
        Dim acad1 As String = Settings.ACAD1
        Dim acad3 As String = Settings.ACAD3
        ' Program Files\Autodesk as the add-in names it, under Mono's Visual Basic runtime.
        Dim installFolder As String = FileIO.SpecialDirectories.ProgramFiles & "\Autodesk"
        Dim installed As String = IO.Path.Combine(installFolder, "AutoCAD 2025", "acad.exe")
        Dim uninstall As Action = Sub() Process.Start("rm", "-rf """ & installFolder & """ " & installFolder.Replace("\", "/")).WaitForExit()
        ' With the current path missing and ACAD1 holding the working one, the link has to fall
        ' back to ACAD1.
        Settings.CurrentAcadPath = standIn & ".missing"
        Settings.ACAD1 = standIn
        Try
            Dim link As New clsWCFCommunicationLibrary
            link.KillAcad()
            Assert.Equal({"AttemptContact", "TerminateACAD"}, LogAfterAcadEnded())

            ' ACAD1 gets its own value back, so the only working program left is the one placed in
            ' the install folder below.
            Settings.ACAD1 = acad1
            Settings.CurrentAcadPath = standIn & ".missing"
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(installed))
            ' A shell script that runs the working acad with the same arguments, so it passes as
            ' acad.exe.
            IO.File.WriteAllText(installed, "#!/bin/sh" & vbLf & "exec """ & standIn & """ ""$@""" & vbLf)
            Process.Start("chmod", "+x """ & installed & """").WaitForExit()
            ' Mono starts a program with each "\" in its path read as "/", so that name leads there too.
            Process.Start("ln", "-s """ & installFolder & """ " & installFolder.Replace("\", "/")).WaitForExit()
            Using watcher As New ModalWatcher
                link = New clsWCFCommunicationLibrary
                link.KillAcad()
                Assert.Empty(watcher.Messages)
            End Using
            ' The link records the path it found in both ACAD3 and CurrentAcadPath.
            Assert.Equal({installed, installed}, {Settings.ACAD3, Settings.CurrentAcadPath})
            ' Skip(2) steps over the first link's lines, since the log is deleted only when the
            ' test starts.
            Assert.Equal({"AttemptContact", "TerminateACAD"}, LogAfterAcadEnded().Skip(2))

            uninstall()
            Settings.CurrentAcadPath = acad1
            ' Each attempt waits out the pipe's 50 s connect timeout, so only the first may come before the question.
            Dim started As Date = Date.Now
            Using watcher As New ModalWatcher
                link = New clsWCFCommunicationLibrary
                Assert.Contains("Server not responding: The AutoCAD WCF Server is not responding to repeated requests for communication. Do you wish to continue trying?", watcher.Messages)
            End Using
            ' One 50 s attempt fits under 90 s and two do not, so this bound shows the question
            ' came after at most one attempt.
            Assert.True(Date.Now < started.AddSeconds(90), "the user was asked only after " & (Date.Now - started).ToString())
        Finally
            Settings.CurrentAcadPath = standIn
            Settings.ACAD1 = acad1
            Settings.ACAD3 = acad3
            uninstall()
        End Try
    End Sub

    <Fact>
    Public Sub WithNoWCFNothingStartsAndVariablesAreBlank()
        ' With NoWCF set the link starts no acad, and both GetVar and SetVar give back an empty
        ' string.
        Settings.NoWCF = True
        Try
            Dim link As New clsWCFCommunicationLibrary
            Assert.Equal({"", ""}, {link.GetVar("USERI3"), link.SetVar("USERI3", "1")})
        Finally
            Settings.NoWCF = False
        End Try

        Assert.Empty(RunningAcads())
        ' The constructor deleted the log and nothing recreated it, which shows no acad ran.
        Assert.False(IO.File.Exists(AcadLog))
    End Sub

    <Fact>
    Public Sub DiagnosticLogWritesEntriesToTheBraviNorSourceAndSwallowsFailures()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "ValnoTiaTests", Guid.NewGuid().ToString("N"))
        Settings.NoWCF = True
        Try
            Dim link As New clsWCFCommunicationLibrary
            ' Given local: and a folder, Mono's EventLog writes each entry as a file under that
            ' folder.
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & folder)
            link.GenerateEventLogEntry(enumLogSourceTypes.SCIMWCFDiagnostics, "Module", "Proc", "Message", EventLogEntryType.Warning, enumDiagnosticRecordType.SCIM_Event_ID.Application_Info)
            link.LogFuncEntry("OnExecute")
            link.LogException("SCIMConnect", "Pipe closed")
            ' No folder can be made under /dev/null, so this entry fails to write; the call must
            ' still return, and the count stays at three.
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:/dev/null/log")
            link.LogDiagnosticData("not written")
        Finally
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", Nothing)
            Settings.NoWCF = False
        End Try

        Dim entries As String() = IO.Directory.GetFiles(folder, "*.log", IO.SearchOption.AllDirectories).OrderBy(Function(f) f).Select(Function(f) IO.File.ReadAllText(f)).ToArray()
        Assert.Equal(3, entries.Length)
        Assert.All(entries, Sub(entry) Assert.Contains("Source: BraviNor Software Diagnostic Logs", entry))
        ' EventLogEntryType.Warning is 2 and Error is 1, so the warning passed in is kept and
        ' LogException writes an error.
        Assert.Contains("EntryType: 2", entries(0))
        ' The text is the source type's name run straight into the message, then module:proc on
        ' the next line.
        Assert.Contains("SCIMWCFDiagnosticsMessage" & vbCrLf & "Module:Proc", entries(0))
        Assert.Contains("SCIMAppLog Event OnExecute has fired " & vbCrLf & "clsWCFCommunicationLibrary:LogFuncEntry", entries(1))
        Assert.Contains("EntryType: 1", entries(2))
        Assert.Contains("Exception in proc SCIMConnect: Pipe closed", entries(2))
    End Sub

End Class
