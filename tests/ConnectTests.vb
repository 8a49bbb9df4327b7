Imports Inventor
Imports Xunit

Public Class ConnectTests

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test starts with the registry value set
    ''' and no acad log left over from an earlier test.
    ''' </summary>
    Public Sub New()
        ' What the product's installer does for the AX edition; the version check reads it.
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\BRAVINOR.COM\Applications\SylaNia3D", "ApplicationGUID", "bb19aee3-5136-42d4-857a-5610cf341489")
        IO.File.Delete(AcadLog)
    End Sub

    ''' <summary>
    ''' Runs the connect job by its button or through Automation and gives the acad stand-in's log,
    ''' once acad has been closed.
    ''' </summary>
    Private Function Connect(ByVal session As (Application As Inventor.Application, AddIn As ValnoTia.ValnoTiaion.ValnoTiaAddInServer), Optional ByVal automation As Boolean = False) As String
        Using watcher As New ModalWatcher
            If automation Then
                session.AddIn.Automation.SCIMConnect()
            Else
                Example.Host.Press(session.Application, "SylaNia 3D Connect")
            End If
            ' The assertion sits inside the Using block, so any message raised while the connect
            ' job runs fails the test.
            Assert.Empty(watcher.Messages)
        End Using
        ' The log is read only after acad has ended, so it also holds the last calls of the run.
        WaitForAcadToEnd()
        Return IO.File.ReadAllText(AcadLog)
    End Function

    Private Sub AssertInOrder(ByVal log As String, ByVal ParamArray expected As String())
        ' Each search begins at the previous match, so the entries must appear in the given order.
        ' For example, in the log "A B", the expected entries "B", "A" find B at 2 and then search
        ' for A from 2, getting -1 and failing. The position is not advanced past a match, so two
        ' identical entries in a row can both match the same text.
        Dim position As Integer = 0
        For Each entry As String In expected
            position = log.IndexOf(entry, position)
            Assert.True(position >= 0, "missing or out of order: " & entry)
        Next
    End Sub

    <Fact>
    Public Sub ConnectExportsThePartAndDrivesAcad()
        Dim session = StartOn("Side.ipt")

        Dim log As String = Connect(session)

        Assert.StartsWith("DWG copy of " & session.Application.ActiveDocument.FullFileName, IO.File.ReadAllText("c:\rcim_work\Side.dwg"))
        Dim lines As String() = IO.File.ReadAllLines("C:\rcim_work\temp.iscc")
        ' One part gives a three-line header (title, DWG path and a line starting with the year)
        ' followed by 20 lines for that part, 23 in all.
        Assert.Equal(23, lines.Length)
        Assert.Equal({"Inventor-SylaNia 3D Connection file", "c:\rcim_work\Side.dwg"}, lines.Take(2))
        Assert.StartsWith(CStr(Date.Now.Year), lines(2))
        Assert.Equal({"Side", "BP075", "90", "Birch Plywood", "", "Cabinet side", "BP075", "Birch Plywood", ""}, lines.Skip(3).Take(9))
        AssertInOrder(log, "AttemptContact", "SetVariable USERI3 1", "Command FILEDIA 0 ",
                      "Command -insert" & vbCr & "*c:/rcim_work/Side.dwg" & vbCr & "0,0,0" & vbCr & vbCr & vbCr & vbLf,
                      "Command -dwgunits" & vbCr & "1" & vbCr, "Command MEASUREMENT 0 ",
                      "Command Rotate3D" & vbCr & "all" & vbCr & vbCr & "Xaxis" & vbCr & "0,0,0" & vbCr & "90" & vbCr,
                      "Command -Vpoint" & vbCr & "1,-1,1" & vbCr, "Command ZOOM EXTENTS ",
                      "Command USERS2" & vbCr & vbCr & vbLf, "SCIMConnect", "GetVariable USERI3", "GetVariable USERS4")
    End Sub

    <Fact>
    Public Sub AutomationConnectRunsInAcimMode()
        Dim session = StartOn("Side.ipt")

        Dim log As String = Connect(session, automation:=True)

        AssertInOrder(log, "Command USERS2" & vbCr & "ACIM" & vbCr, "SCIMConnect", "GetVariable USERS3")
        Assert.Equal(23, IO.File.ReadAllLines("C:\rcim_work\temp.iscc").Length)
    End Sub

    <Fact>
    Public Sub AssemblyExportTakesVisiblePartsOfSubAssembliesWithoutRotating()
        Dim session = StartOn("Cabinet.iam")

        Dim log As String = Connect(session)

        Dim lines As String() = IO.File.ReadAllLines("C:\rcim_work\temp.iscc")
        Assert.Equal(43, lines.Length)
        Assert.Equal({"c:\rcim_work\Cabinet.dwg", "Side", "Shelf"}, {lines(1), lines(3), lines(23)})
        Assert.False(IO.File.Exists("c:\rcim_work\Cabinet_BOM.xls"))
        Assert.DoesNotContain("Rotate3D", log)
        Assert.Contains("Command -insert" & vbCr & "*c:/rcim_work/Cabinet.dwg", log)
    End Sub

    <Fact>
    Public Sub AnImportThatDidNotStartIsReportedAndNotWaitedFor()
        Dim session = StartOn("Cabinet.iam")
        For Each occurrence As ComponentOccurrence In session.Application.ActiveDocument.ComponentDefinition.Occurrences
            occurrence.Visible = False
        Next
        IO.File.Delete("C:\rcim_work\temp.iscc")

        ' Should the command wait for ever, ending acad ends the wait.
        Using watchdog As New Timer With {.Interval = 20000, .Enabled = True}
            ' Tick fires after 20000 ms (20 s) and kills every process named acad.
            AddHandler watchdog.Tick, Sub() Array.ForEach(Process.GetProcessesByName("acad"), Sub(acad) acad.Kill())
            Using watcher As New ModalWatcher
                Example.Host.Press(session.Application, "SylaNia 3D Connect")
                ' Exactly one message is expected, and it must end with the stage 8 failure text.
                Assert.Single(watcher.Messages, Function(m) m.EndsWith("RunSCIMinACAD at stage 8 in ValnoTiaCmd.vb has thrown an exception. The error data is displayed below. " & vbCrLf & "AutoCAD did not start the SylaNia 3D import."))
            End Using
        End Using
        WaitForAcadToEnd()
        ' USERI3 is never read, so the add-in did not wait for an import that had not started.
        Assert.DoesNotContain("GetVariable USERI3", IO.File.ReadAllText(AcadLog))
    End Sub

    <Fact>
    Public Sub MillimetrePartsSetTheDrawingToMetricUnits()
        Dim session = StartOn("Side.ipt")
        session.Application.ActiveDocument.UnitsOfMeasure.LengthUnits = UnitsTypeEnum.kMillimeterLengthUnits

        Dim log As String = Connect(session)

        ' The first test, with the part's own units, expects -dwgunits 1 and MEASUREMENT 0.
        ' Millimetres give 3 and 1 instead, after the add-in reads MEASUREMENT.
        AssertInOrder(log, "GetVariable MEASUREMENT", "Command -dwgunits" & vbCr & "3" & vbCr, "Command MEASUREMENT 1 ")
    End Sub

    <Fact>
    Public Sub ConnectRefusesOtherEnvironmentsLaterVersionsAndUnsavedFiles()
        ' Each press is followed by a change that removes the previous refusal. The third press
        ' runs with Major still at 30, yet it expects the unsaved-file message, so that check is
        ' answered before the version check.
        Dim session = StartOn("Side.ipt", "DLxDrawingEnvironment")
        Dim userInterface As UserInterfaceManager = session.Application.UserInterfaceManager

        Using watcher As New ModalWatcher
            Example.Host.Press(session.Application, "SylaNia 3D Connect")
            userInterface.ActiveEnvironment = userInterface.Environments("PMxPartEnvironment")
            session.Application.SoftwareVersion.Major = 30
            Example.Host.Press(session.Application, "SylaNia 3D Connect")
            session.Application.Documents.Add(DocumentTypeEnum.kPartDocumentObject)
            Example.Host.Press(session.Application, "SylaNia 3D Connect")

            Assert.Equal({"SylaNia 3D Error: This command applies only to Assembly or Part Environments",
                          "SylaNia 3D Incompatible Version: SylaNia 3D is not compatible with this version of Autodesk Inventor. Please contact BRAVINOR at 555-0100 for more assistance.",
                          "SylaNia 3D Error: This file has not been saved." & vbCrLf & "SylaNia 3D Connect disabled." & vbCrLf & "Save this file and try again."}, watcher.Messages)
        End Using
        ' The constructor deleted the log, so its absence shows that none of the three refused
        ' presses started acad.
        Assert.False(IO.File.Exists(AcadLog))
    End Sub

End Class
