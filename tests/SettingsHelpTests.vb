Imports Xunit

''' <summary>
''' Tests for the host's Settings and Help buttons, which hand work to outside programs; the tests
''' catch those programs by their command line or through a small viewer script.
''' </summary>
Public Class SettingsHelpTests

    ''' <summary>
    ''' Presses Settings and gives the names the settings file holds as custom and as standard; ends
    ''' the settings tool, which must have been started.
    ''' </summary>
    Private Function PressSettings(ByVal documentName As String) As (Custom As String(), Standard As String())
        Dim session = StartOn(documentName)
        Example.Host.Press(session.Application, "Settings")

        ' Polls every process's /proc/<id>/cmdline for up to 10 s and kills each one running the
        ' settings tool, so none is left behind; if none shows up, started stays False and the
        ' assert fails.
        Dim started As Boolean = False
        Dim deadline As Date = Date.Now.AddSeconds(10)
        While Not started And Date.Now < deadline
            For Each candidate As Process In Process.GetProcesses()
                If IO.File.Exists("/proc/" & candidate.Id & "/cmdline") AndAlso IO.File.ReadAllText("/proc/" & candidate.Id & "/cmdline").Contains(AppFolder & "SylaNia Settings.exe") Then
                    candidate.Kill()
                    started = True
                End If
            Next
        End While
        Assert.True(started, "the settings tool was not started")

        ' The file is read only after the tool was seen, and the names are split by their Custom
        ' attribute into the two arrays.
        Dim properties = XElement.Load(AppFolder & "SylaNia3DProperties.xml").<Property>
        Return (properties.Where(Function(p) p.@Custom = "true").Select(Function(p) p.@Name).ToArray(),
                properties.Where(Function(p) p.@Custom = "false").Select(Function(p) p.@Name).ToArray())
    End Function

    <Fact>
    Public Sub SettingsWritesThePartsPropertyNamesAndStartsTheTool()
        Dim names = PressSettings("Shelf.ipt")

        ' A part's custom names here are only Thickness, and the standard set is the eleven names
        ' listed.
        Assert.Equal({"Thickness"}, names.Custom)
        Assert.Equal({"Title", "Subject", "Author", "Keywords", "Comments", "Part Number", "Description", "Stock Number", "Material", "Designer", "Project"}, names.Standard)
    End Sub

    <Fact>
    Public Sub SettingsWritesThePropertyNamesOfEveryDocumentTheAssemblyReferences()
        Dim names = PressSettings("Cabinet.iam")

        ' An assembly adds the custom names of the documents it references, so Grain Direction
        ' appears beside Thickness.
        Assert.Equal({"Thickness", "Grain Direction"}, names.Custom)
        Assert.Contains("Stock Number", names.Standard)
        Assert.DoesNotContain("Company", names.Standard)
    End Sub

    <Fact>
    Public Sub SettingsWithNoDocumentActiveHandsNothingOn()
        Dim application As Inventor.Application = StartOn("Shelf.ipt").Application
        ' Deleted first, so that its absence afterwards shows Settings wrote nothing.
        IO.File.Delete(AppFolder & "SylaNia3DProperties.xml")
        application.ActiveDocument = Nothing

        Example.Host.Press(application, "Settings")

        Assert.False(IO.File.Exists(AppFolder & "SylaNia3DProperties.xml"))
    End Sub

    <Fact>
    Public Sub HelpOpensTheHelpFileInTheViewerWithOrWithoutADocument()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "ValnoTiaTests")
        Dim viewer As String = IO.Path.Combine(folder, "viewer.sh")
        Dim opened As String = IO.Path.Combine(folder, "viewer.txt")
        IO.Directory.CreateDirectory(folder)
        ' The script writes the arguments it was given into viewer.txt.
        IO.File.WriteAllText(viewer, "#!/bin/sh" & vbLf & "echo ""$@"" > " & opened & vbLf)
        Process.Start("chmod", "+x " & viewer).WaitForExit()
        Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", viewer)
        Dim application As Inventor.Application = StartOn("Side.ipt").Application
        Try
            ' First with the part active, then with no active document.
            For Each document As Inventor.Document In {application.ActiveDocument, Nothing}
                ' Deleted on each pass, so the wait below ends only on this pass's write.
                IO.File.Delete(opened)
                application.ActiveDocument = document
                Example.Host.Press(application, "Help")
                Dim deadline As Date = Date.Now.AddSeconds(10)
                While Not IO.File.Exists(opened) And Date.Now < deadline
                    Threading.Thread.Sleep(100)
                End While
                ' The shell creates the file before echo has written into it, so a short pause
                ' lets the text arrive.
                Threading.Thread.Sleep(200)
                ' Trim drops the newline that echo adds.
                Assert.Equal(AppFolder & "SylaNia3D.chm", IO.File.ReadAllText(opened).Trim())
            Next
        Finally
            Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", Nothing)
        End Try

        Assert.True(IO.File.Exists(AppFolder & "SylaNia3D.chm"))
    End Sub

End Class
