' Starts the CAD application and connects to it over a ServiceWire named pipe, then forwards
' variable reads and writes, commands, inserts and window control to it through the pipe client's
' proxy. The constructor does all setup in a fixed order: it writes a startup flag file holding a
' fresh GUID, resolves the executable from settings or by searching Program Files, launches it
' with a preload script, and then blocks, polling until the pipe answers. Each pipe call goes
' through the client that ReInitPipeFactory builds and ConnectToWCFTransmitter tests. When the
' settings' NoWCF is True, the constructor skips all setup, and several wrappers return without
' touching the pipe. The remaining methods write Windows event log entries tagged with module and
' procedure names.
Imports ValnoTia.PublicFunctions

Imports System.Diagnostics.EventLog
Imports System.Diagnostics.Process

Imports scWCFCommonIntf
Imports System.IO
Imports ServiceWire


Public Class clsWCFCommunicationLibrary

    Private WithEvents tmWCFTimer As New System.Windows.Forms.Timer

    Dim nConnectionAttempts As Integer = 0
    ''' <summary>
    ''' Set only by the constructor's polling loop, and no other member reads it; it stays False if
    ''' the user stops retrying.
    ''' </summary>
    Dim bHasConnected As Boolean = False


    ''' <summary>
    ''' One settings instance per object supplies paths, the pipe name and the NoWCF switch to every
    ''' method, and the constructor writes the resolved executable paths and the GUID channel back
    ''' into it.
    ''' </summary>
    Private WCFSettings As New scWCFCommonIntf.clsCommonSettings

    Private Const MODULE_NAME As String = NameOf(clsWCFCommunicationLibrary)
    Private Const FILE_NAME As String = NameOf(clsWCFCommunicationLibrary)


    ''' <summary>
    ''' Stays Nothing until the first connection attempt and is reset to Nothing after a failed one,
    ''' so wrappers that call Proxy without a Try raise a NullReferenceException in that state.
    ''' </summary>
    Private objAutoCADWCFInterface As ServiceWire.NamedPipes.NpClient(Of interSCIM__AutoCad_WCF_API)
    Private WithEvents tmHeartBeat As New Timers.Timer
    Private nHeartBeatCount As Double = 0
    ''' <summary>
    ''' Read only in the constructor, to build the preload script path, so changing it after
    ''' construction has no effect on the launch.
    ''' </summary>
    Public AppFolder As String = "C:\Program Files\BraviNor.com, Inc\SylaNia3D\"
    Public AppSettingsFolder As String = "C:\Users\Public\Documents\BraviNor.Com\SylaNia3D\"

    Public Sub New()
        Dim sProcName As String = System.Reflection.MethodBase.GetCurrentMethod().Name


        ' The flag file is written before the executable is resolved and launched, so a fresh GUID
        ' is on disk and in SCIMTempPipeChannel before the application starts.
        dMsgBox("Before CreateWCFStartUpFlag")
        CreateWCFStartUpFlag()
        dMsgBox("Before CreateWCFStartUpFlag")

        ' This keeps the path as configured, before the fallback below replaces it.
        Dim sAppstring As String = WCFSettings.CurrentAcadPath

        ' With NoWCF True, the constructor skips path resolution, launch and connection, leaving
        ' the pipe client Nothing.
        If WCFSettings.NoWCF = False Then

            ' The fallbacks run only when the configured CurrentAcadPath is missing; if none of
            ' them exists, the path is left as it was and block 1 finds it missing.
            If My.Computer.FileSystem.FileExists(WCFSettings.CurrentAcadPath) = False Then
                ' ACAD3 is tried first, then ACAD2, then ACAD1. If none exists, block 1 searches the
                ' install folder.
                If My.Computer.FileSystem.FileExists(WCFSettings.ACAD3) = True Then
                    WCFSettings.CurrentAcadPath = WCFSettings.ACAD3
                Else
                    If My.Computer.FileSystem.FileExists(WCFSettings.ACAD2) = True Then
                        WCFSettings.CurrentAcadPath = WCFSettings.ACAD2
                    Else
                        If My.Computer.FileSystem.FileExists(WCFSettings.ACAD1) = True Then
                            WCFSettings.CurrentAcadPath = WCFSettings.ACAD1
                        End If
                    End If
                End If
            End If

            ' Collects every match for every searched name before any path is chosen.
            Dim lstFoundFiles As New List(Of String)


            dMsgBox(sAppstring)
            Try

                dMsgBox("Block ID 1")
                If My.Computer.FileSystem.FileExists(WCFSettings.CurrentAcadPath) = False Then
                    dMsgBox("CurrentAcadPath does not exist")
                    For Each sFileName As String In WCFSettings.AutocadFileNames

                        Dim sFiles As Collections.ObjectModel.ReadOnlyCollection(Of String)
                        ' Each entry of AutocadFileNames is used as a search pattern across all
                        ' subfolders of the vendor folder under Program Files; GetFiles throws if
                        ' that folder is absent, which ends block 1 through its Catch with
                        ' CurrentAcadPath unchanged.
                        sFiles = My.Computer.FileSystem.GetFiles(My.Computer.FileSystem.SpecialDirectories.ProgramFiles + "\Autodesk", FileIO.SearchOption.SearchAllSubDirectories, sFileName)
                        For Each sFoundFile As String In sFiles
                            lstFoundFiles.Add(sFoundFile)

                        Next

                    Next

                    'code to check to see if the "current" application currently running, matches one of the pre-set versions
                    'And add it to the list if it is a vallid version.

                    For Each sAppstring In lstFoundFiles
                        ' This loop reuses sAppstring, so the configured path saved earlier is
                        ' overwritten. Example: found files under 2023 and then 2025 folders set
                        ' ACAD1 and ACAD3 and leave CurrentAcadPath on the 2025 file.
                        If sAppstring.Contains("2025") = True Then
                            ' The years are checked in the order 2025, 2024, 2023, and only the first
                            ' match is stored. A path containing none of them leaves every setting
                            ' unchanged, and the last found path that matches is launched.
                            WCFSettings.ACAD3 = sAppstring
                            WCFSettings.CurrentAcadPath = sAppstring
                        Else
                            If sAppstring.Contains("2024") = True Then
                                WCFSettings.ACAD2 = sAppstring
                                WCFSettings.CurrentAcadPath = sAppstring
                            Else
                                If sAppstring.Contains("2023") = True Then
                                    WCFSettings.ACAD1 = sAppstring
                                    WCFSettings.CurrentAcadPath = sAppstring
                                End If
                            End If
                        End If
                    Next


                End If

            Catch ex As Exception
                ' The error is reported but does not stop the constructor, so block 2 still runs
                ' with whatever path was resolved.
                MsgBox("An exception has occured in " & sProcName & " in block ID 1. The reported exception details are: " & vbCrLf & ex.Message)
            End Try

            Try
                dMsgBox("Block ID 2")
                ' The check is repeated because both the fallbacks and the search may have failed
                ' to find a file.
                If My.Computer.FileSystem.FileExists(WCFSettings.CurrentAcadPath) = True Then
                    ' Process.Start passes the /b switch with the preload script path in quotes,
                    ' so the spaces in AppFolder stay one argument; the call returns without
                    ' waiting for the program.
                    Start(WCFSettings.CurrentAcadPath, " /b """ & AppFolder & "preload.scr" & """ /nologo")
                Else
                    dMsgBox("CurrentAcadPath does not exist")
                End If


            Catch ex As Exception
                MsgBox("An exception has occured in " & sProcName & " in block ID 2. The reported exception details are: " & vbCrLf & ex.Message)
            End Try


            Try
                dMsgBox("Block ID 3")

                ' Counts attempts since the last Yes answer, not in total.
                Dim nAttemptCount As Integer = 0

                ' This polls on the constructor's own thread, so New does not return until a
                ' connection succeeds or the user stops it. When block 2 launched nothing, the user
                ' is asked after the first attempt.
                While bHasConnected = False
                    ' Each round waits 2000 ms before trying, so 250 attempts take at least 500
                    ' seconds before the prompt, plus the time each connection attempt takes.
                    System.Threading.Thread.Sleep(2000)
                    bHasConnected = ConnectToWCFTransmitter()



                    nAttemptCount = nAttemptCount + 1

                    ' Or evaluates both sides, so the file check runs every round; Yes resets the
                    ' count to 0, and No leaves bHasConnected False without raising an error.
                    If nAttemptCount = 250 Or My.Computer.FileSystem.FileExists(WCFSettings.CurrentAcadPath) = False Then
                        If MsgBox("The AutoCAD WCF Server is not responding to repeated requests for communication. Do you wish to continue trying?", MsgBoxStyle.YesNo, "Server not responding") = MsgBoxResult.Yes Then
                            nAttemptCount = 0
                        Else
                            Exit While
                        End If
                    End If
                End While

            Catch ex As Exception
                MsgBox("An exception has occured in " & sProcName & " in block ID 3. The reported exception details are: " & vbCrLf & ex.Message)
            End Try


        End If

    End Sub

    ''' <summary>
    ''' Returns an empty string when NoWCF is True; otherwise it returns whatever GetVariable gives
    ''' for psString.
    ''' </summary>
    Public Function GetVar(ByVal psString As String) As String
        Dim sRetVal As String = "nothing"
        If WCFSettings.NoWCF = True Then
            sRetVal = ""

        Else
            Try

                sRetVal = objAutoCADWCFInterface.Proxy.GetVariable(psString)
            Catch ex As Exception
                ' A failed call returns "0". The "nothing" start value is never returned when NoWCF
                ' is False.
                sRetVal = "0"
            End Try

        End If

        Return sRetVal
    End Function

    ''' <summary>
    ''' Returns an empty string when NoWCF is True; otherwise it returns "nothing" whether
    ''' SetVariable succeeds or throws, because the result is never reassigned and the exception is
    ''' discarded.
    ''' </summary>
    Public Function SetVar(ByVal var As String, val As String) As String
        Dim sRetVal As String = "nothing"
        If WCFSettings.NoWCF = True Then
            sRetVal = ""
        Else
            Try

                objAutoCADWCFInterface.Proxy.SetVariable(var, val)
            Catch ex As Exception
            End Try
        End If

        Return sRetVal
    End Function
    ''' <summary>
    ''' Unlike GetVar, it does not check NoWCF; with no client, the NullReferenceException from
    ''' Proxy is caught and False is returned.
    ''' </summary>
    Public Function SCIMCONNECT() As Boolean
        Dim bRetVal As Boolean = False

        Try
            bRetVal = objAutoCADWCFInterface.Proxy.SCIMConnect()
        Catch ex As Exception
            bRetVal = False
        End Try

        Return bRetVal
    End Function

    ''' <summary>
    ''' Any failure, including a missing client, is discarded, so the caller cannot tell whether the
    ''' command was sent.
    ''' </summary>
    Public Sub AcadSendCommand(ByVal psSend As String)

        Try
            objAutoCADWCFInterface.Proxy.ActiveDocSendCommand(psSend)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Returns the application's result, or False if the call throws.
    ''' </summary>
    Public Function Insert(ByVal psSend As List(Of String)) As Boolean
        Dim bRetVal As Boolean = False
        Try

            bRetVal = objAutoCADWCFInterface.Proxy.Insert(psSend)
        Catch ex As Exception
        End Try

        Return bRetVal
    End Function

    ''' <summary>
    ''' Vpoint and Rotate forward the call with no arguments and discard any exception.
    ''' </summary>
    Public Sub Vpoint()
        Try
            objAutoCADWCFInterface.Proxy.VPoint()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Rotate()
        Try
            objAutoCADWCFInterface.Proxy.Rotate()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' No Try surrounds the call, so a missing client or a pipe failure reaches the caller;
    ''' ShowACAD behaves the same way.
    ''' </summary>
    Public Sub HideACAD()
        If WCFSettings.NoWCF = False Then
            objAutoCADWCFInterface.Proxy.Visible(False)
        Else
            'no code for no wcf version of function
        End If
    End Sub

    Public Sub ShowACAD()
        If WCFSettings.NoWCF = False Then
            objAutoCADWCFInterface.Proxy.Visible(True)
        End If
    End Sub
    ''' <summary>
    ''' Return Nothing in a Boolean function yields False, and the NoWCF branch ends without a
    ''' Return, which also yields False, so every normal return is False; MaximizeWindow follows the
    ''' same pattern.
    ''' </summary>
    Public Function MinimizeWindow() As Boolean
        If WCFSettings.NoWCF = False Then
            objAutoCADWCFInterface.Proxy.MinimizeWindow()

            Return Nothing
        Else
            'no code for no wcf version of function
        End If
    End Function
    Public Function MaximizeWindow() As Boolean
        If WCFSettings.NoWCF = False Then
            objAutoCADWCFInterface.Proxy.MaximizeWindow()

            Return Nothing
        Else
            'no code for no wcf version of function
        End If

    End Function

    ''' <summary>
    ''' Checks neither NoWCF nor errors, so with no client it throws a NullReferenceException.
    ''' </summary>
    Public Sub KillAcad()
        objAutoCADWCFInterface.Proxy.TerminateACAD()
    End Sub

    ''' <summary>
    ''' Builds a new client for the pipe named by SCIMPipeURL, with a 50000 ms connect timeout, on
    ''' every call; any construction error is discarded, leaving objAutoCADWCFInterface as it was.
    ''' </summary>
    Private Sub ReInitPipeFactory()
        Try
            If WCFSettings.NoWCF = False Then


                Dim objEndPoint As New ServiceWire.NamedPipes.NpEndPoint(WCFSettings.SCIMPipeURL, 50000)
                objAutoCADWCFInterface = New ServiceWire.NamedPipes.NpClient(Of scWCFCommonIntf.interSCIM__AutoCad_WCF_API)(objEndPoint)


            Else

                'no code for no wcf version of function
            End If
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Rebuilds the client and calls AttemptContact, returning True only when the remote side
    ''' answers True. Any exception, including one from a Nothing client, resets the field to
    ''' Nothing and returns False, so the next round rebuilds it from scratch.
    ''' </summary>
    Private Function ConnectToWCFTransmitter() As Boolean
        Dim bRetVal As Boolean = False

        If WCFSettings.NoWCF = False Then
            Try
                ReInitPipeFactory()
                bRetVal = objAutoCADWCFInterface.Proxy.AttemptContact()

                If bRetVal = True Then 'we can successfully call methods on this ojbect
                    ' The heartbeat timer starts only after a successful contact; 100000 ms is 100
                    ' seconds.
                    tmHeartBeat.Interval = 100000
                    tmHeartBeat.Start()

                End If

            Catch ex As Exception
                objAutoCADWCFInterface = Nothing
            End Try

        Else

            'no code for no wcf version of function
        End If


        Return bRetVal
    End Function

    Private Sub pipeFactory_Closed(sender As Object, e As System.EventArgs)

    End Sub


    Private Sub pipeFactory_Closing(sender As Object, e As System.EventArgs)

    End Sub

    Private Sub pipeFactory_Faulted(sender As Object, e As System.EventArgs)

    End Sub

    Private Sub pipeFactory_Opened(sender As Object, e As System.EventArgs)
    End Sub

    Private Sub pipeFactory_Opening(sender As Object, e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Each call writes a new GUID, replacing both the file contents and SCIMTempPipeChannel,
    ''' because this StreamWriter constructor overwrites an existing file.
    ''' </summary>
    Public Sub CreateWCFStartUpFlag()
        Dim sProcName As String = System.Reflection.MethodBase.GetCurrentMethod().Name

        Try

            If WCFSettings.NoWCF = False Then
                dMsgBox("Nowcf is false")


                ' Creates the flag file's folder when it is missing, because StreamWriter does not
                ' create directories.
                Dim sFlagFileDirectory As String = Path.GetDirectoryName(WCFSettings.WCFFlagFileName)
                If My.Computer.FileSystem.DirectoryExists(sFlagFileDirectory) = False Then
                    My.Computer.FileSystem.CreateDirectory(sFlagFileDirectory)
                End If


                Using tfFile As New StreamWriter(WCFSettings.WCFFlagFileName)

                    Dim guid As System.Guid

                    guid = System.Guid.NewGuid

                    tfFile.Write(guid.ToString())

                    ' The same GUID text goes to the file and to the settings, so the two match
                    ' after a successful call; if opening the file throws, the channel keeps its
                    ' old value.
                    WCFSettings.SCIMTempPipeChannel = guid.ToString

                End Using

                dMsgBox("File has been written")

            Else
                dMsgBox("Nowcf is true")

            End If
        Catch ex As Exception

            MsgBox("An exception has occured in " & sProcName & ". The reported exception details are: " & vbCrLf & ex.Message)

        End Try

    End Sub

#Region "Utility Methods"

    ''' <summary>
    ''' Builds one entry from the name of SourceName, then psMessage, a line break, and module:proc.
    ''' Example: LogEntry("Open") writes SCIMWCFTransmitter, a carriage return, Entry call to Open,
    ''' a new line and Open:Open. Any failure is discarded, and the EventLog is disposed in Finally.
    ''' </summary>
    Public Sub GenerateEventLogEntry(ByVal SourceName As enumLogSourceTypes, _
                                          ByVal psModule As String, ByVal psProc As String, _
                                          ByVal psMessage As String, _
                                          ByVal psMessageType As EventLogEntryType, _
                                          ByVal psEntryID As enumDiagnosticRecordType.SCIM_Event_ID)

        Dim objEventLog As New EventLog
        Dim MySource As String = "BraviNor Software Diagnostic Logs"

        Try

            psMessage = psMessage + vbCrLf + psModule + ":" + psProc
            objEventLog.Source = MySource
            objEventLog.WriteEntry(SourceName.ToString() + psMessage, psMessageType)
        Catch ex As Exception
        Finally
            objEventLog.Dispose()
            objEventLog = Nothing

        End Try


    End Sub

    ''' <summary>
    ''' LogEntry, LogExit and LogException pass the procedure name as both the module and the proc,
    ''' so it appears twice in the entry's last line.
    ''' </summary>
    Friend Sub LogEntry(ByVal psProcName As String)

        GenerateEventLogEntry(enumLogSourceTypes.SCIMWCFTransmitter, psProcName, psProcName, _
                              vbCr + "Entry call to " + psProcName, _
                              EventLogEntryType.Information, _
                              enumDiagnosticRecordType.SCIM_Event_ID.Application_Info)

    End Sub

    Friend Sub LogExit(ByVal psProcName As String)

        GenerateEventLogEntry(enumLogSourceTypes.SCIMWCFTransmitter, psProcName, psProcName, _
                               vbCr + "Exiting proc " + psProcName, _
                               EventLogEntryType.Information, _
                               enumDiagnosticRecordType.SCIM_Event_ID.Application_Info)

    End Sub

    ''' <summary>
    ''' Logged as the Error type, but with the Application_Info event id.
    ''' </summary>
    Friend Sub LogException(ByVal psProcName As String, _
                            ByVal psErrorDescription As String)

        GenerateEventLogEntry(enumLogSourceTypes.SCIMWCFTransmitter, psProcName, psProcName, _
                               vbCr + "Exception in proc " + psProcName + ": " + psErrorDescription, _
                               EventLogEntryType.Error, _
                               enumDiagnosticRecordType.SCIM_Event_ID.Application_Info)

    End Sub

    '----------------------

    Friend Sub LogFuncEntry(ByVal psMethodName As String)

        ' GetCurrentMethod here names LogFuncEntry itself, so the entry ends with the class name
        ' and LogFuncEntry; the caller's method name appears only in the message text.
        GenerateEventLogEntry(enumLogSourceTypes.SCIMAppLog, _
                              MODULE_NAME, _
                              System.Reflection.MethodBase.GetCurrentMethod().Name, _
                              " Event " & psMethodName & " has fired ", _
                              EventLogEntryType.Information, _
                              enumDiagnosticRecordType.SCIM_Event_ID.Application_Status)

    End Sub
    Friend Sub LogFuncExit(ByVal psMethodName As String)

        ' As in LogFuncEntry, the proc recorded is LogFuncExit, not the handler being left.
        GenerateEventLogEntry(enumLogSourceTypes.SCIMAppLog, _
                              MODULE_NAME, _
                              System.Reflection.MethodBase.GetCurrentMethod().Name, _
                              " Leaving event handler " & psMethodName, _
                              EventLogEntryType.Information, _
                              enumDiagnosticRecordType.SCIM_Event_ID.Application_Status)

    End Sub

    Friend Sub LogErrorData(ByVal psErrorData As String)

        ' Uses the diagnostics source with the Information type, and prefixes the caller's text
        ' with the same fixed sentence every time.
        GenerateEventLogEntry(enumLogSourceTypes.SCIMWCFDiagnostics, _
                              MODULE_NAME, _
                              System.Reflection.MethodBase.GetCurrentMethod().Name, _
                              " An error has occured in clsManaged_Wrap_ServiceHost.vb. Error data is: " & psErrorData, _
                              EventLogEntryType.Information, _
                              enumDiagnosticRecordType.SCIM_Event_ID.Application_Status)

    End Sub


    Friend Sub LogDiagnosticData(ByVal psDiagData As String)


        ' Built the same way as LogErrorData; only the message prefix differs.
        GenerateEventLogEntry(enumLogSourceTypes.SCIMWCFDiagnostics, _
                              MODULE_NAME, _
                              System.Reflection.MethodBase.GetCurrentMethod().Name, _
                              " !!!DIAGNOSTIC DATA: " & psDiagData, _
                              EventLogEntryType.Information, _
                              enumDiagnosticRecordType.SCIM_Event_ID.Application_Status)

    End Sub

#End Region

End Class
