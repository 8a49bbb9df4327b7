''' <summary>
''' Runs an Inventor button command that exports the active part or assembly to AutoCAD and starts
''' an import there. StartCommand calls ExecuteCommand, which first applies a registry-based
''' compatibility rule. It then exports the parts-only BOM for assemblies, runs GetPartInfo inside a
''' transaction that is later aborted, saves a DWG copy and, when part data exists, writes
''' temp.iscc, and finally calls RunSCIMinACAD. RunSCIMinACAD drives AutoCAD with command strings
''' and uses the user system variables USERI3, USERI4 and USERS2 to USERS4 as a handshake, waiting
''' for the import and reading back what to do next. Every output goes under c:\rcim_work, and the
''' extension-less path kept in DwgName ties the export steps to the AutoCAD insert.
''' </summary>
Friend Class ValnoTiaCmd
    Inherits Command

    Private Const MODULE_NAME As String = "ValnoTiaCmd.vb"
    Private m_ActiveDoc As Inventor.Document
    Private m_AssemblyDocument As Inventor.AssemblyDocument
    Private m_IsAssembly As Boolean

    Private objDocCollection As Inventor.Documents

    ''' <summary>
    ''' Target path without extension, e.g. c:\rcim_work\Cabinet A. BOMExport and the SaveCopyAs
    ''' methods set it, and RunSCIMinACAD and WriteConnectFile add .dwg to it.
    ''' </summary>
    Private m_DwgName As String

    'Form showing the progress done so far in this add-in.
    Private frmProgressBar1 As frmProgressBar

    Private Property DwgName() As String
        Get
            Return m_DwgName
        End Get
        Set(ByVal value As String)
            m_DwgName = value
        End Set
    End Property
    Private Property AssemblyDocument() As Inventor.AssemblyDocument
        Get
            Return m_AssemblyDocument
        End Get
        Set(ByVal value As Inventor.AssemblyDocument)
            m_AssemblyDocument = value
        End Set
    End Property
    Private Property IsAssembly() As Boolean
        Get
            Return m_IsAssembly
        End Get
        Set(ByVal value As Boolean)
            m_IsAssembly = value
        End Set
    End Property
    ''' <summary>
    ''' Assigning a document also classifies it. AssemblyDocument is replaced only for assemblies,
    ''' so after a part is assigned it still holds the earlier assembly and IsAssembly must be
    ''' tested first.
    ''' </summary>
    Private Property ActiveDoc() As Inventor.Document
        Get
            Return m_ActiveDoc
        End Get
        Set(ByVal value As Inventor.Document)
            m_ActiveDoc = value
            If (m_ActiveDoc.DocumentType = Inventor.DocumentTypeEnum.kAssemblyDocumentObject) Then
                Me.AssemblyDocument = CType(m_ActiveDoc, Inventor.AssemblyDocument)
                Me.IsAssembly = True
            Else
                Me.IsAssembly = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Folder reported back by AutoCAD in USERS4. RunSCIMinACAD clears it before the handshake, and
    ''' ExecuteCommand opens it only when it names an existing directory.
    ''' </summary>
    Private m_ResultFileFolder As String = ""
    Private Property ResultFileFolder() As String
        Get
            Return m_ResultFileFolder
        End Get
        Set(value As String)
            m_ResultFileFolder = value
        End Set
    End Property
    ''' <summary>
    ''' Set from USERI4 after the import. Values other than 0 or 1 leave the setting from the
    ''' previous run in place.
    ''' </summary>
    Private m_ShowResultFolder As Boolean = False
    Private Property ShowResultFolder() As Boolean
        Get
            Return m_ShowResultFolder
        End Get
        Set(value As Boolean)
            m_ShowResultFolder = value
        End Set
    End Property
    ''' <summary>
    ''' Proceeds only in the assembly, part or sheet metal environment. Both sides are lower-cased,
    ''' so the environment names match regardless of case.
    ''' </summary>
    Protected Overrides Sub ButtonDefinition_OnExecute(ByVal context As Inventor.NameValueMap)

        Dim oEnvMgr As Inventor.Environment
        oEnvMgr = m_application.UserInterfaceManager.ActiveEnvironment
        If LCase(oEnvMgr.InternalName) <> LCase("AMxAssemblyEnvironment") _
            And LCase(oEnvMgr.InternalName) <> LCase("PMxPartEnvironment") _
            And LCase(oEnvMgr.InternalName) <> LCase("MBxSheetMetalEnvironment") Then
            MessageBox.Show("This command applies only to Assembly or Part Environments", "SylaNia 3D Error")
            Exit Sub
        End If
        ' If this command is already started, stop it.
        If m_commandIsRunning Then
            Me.StopCommand()
        End If

        ' Start this command.
        Me.StartCommand()
    End Sub
    ''' <summary>
    ''' Runs the whole export synchronously. The document must have been saved, because every output
    ''' path is derived from its FullFileName. Interaction is disabled and the command stopped
    ''' whether or not the export ran.
    ''' </summary>
    Public Overrides Sub StartCommand()
        ' Call the base class which will do some basic work.
        MyBase.StartCommand()
        ' Subscribe to event.
        Me.SubscribeToEvent(Interaction.InteractionTypeEnum.kSelection)
        ' Enable the user interaction.
        Me.EnableInteraction()


        Me.ActiveDoc = objInvApp.ActiveDocument
        If (Me.ActiveDoc.FullFileName = "") Then
            MsgBox("This file has not been saved." & vbCrLf &
                   "SylaNia 3D Connect disabled." & vbCrLf &
                   "Save this file and try again.", vbExclamation, "SylaNia 3D Error")
        Else
            ' Here the import is always started without the ACIM option. RunSCIMinACAD therefore
            ' sends a bare USERS2 reply and closes AutoCAD unless AutoCAD answers KEEP AUTOCAD
            ' RUNNING.
            Dim SCIMConnectACIM As Boolean = False

            Me.ExecuteCommand(SCIMConnectACIM)
        End If

        ' Execution of the command is complete so cleanup.
        Me.DisableInteraction()
        Me.StopCommand()
    End Sub
    ''' <summary>
    ''' Each stage updates the progress form and calls DoEvents so the form repaints. A failing
    ''' stage shows the exception, closes the form and returns, so no later stage runs. The order
    ''' matters: DwgName, set during the export steps, feeds both the connect file and the AutoCAD
    ''' insert.
    ''' </summary>
    Public Overrides Sub ExecuteCommand(Optional SCIMConnectACIM As Boolean = False)
        Dim oTransMgr As Inventor.TransactionManager = objInvApp.TransactionManager
        ' Check to see if the current version of SylaNia is compatible with Inventor.
        If CheckSoftwareVersion() = False Then
            MsgBox("SylaNia 3D is not compatible with this version of Autodesk Inventor. Please contact BRAVINOR at 555-0100 for more assistance.", vbExclamation, "SylaNia 3D Incompatible Version")
            Exit Sub
        End If

        ' A new progress form is created on each run, and every early return after this point
        ' closes it.
        frmProgressBar1 = New frmProgressBar
        Dim Invalid As Char() = System.IO.Path.GetInvalidFileNameChars()
        Dim oTransaction As Inventor.Transaction

        ' Refreshes ActiveDoc and IsAssembly from the document that is active at this moment.
        Me.ActiveDoc = objInvApp.ActiveDocument

        objDocCollection = objInvApp.Documents
        frmProgressBar1.Show()
        frmProgressBar1.lblProgress.Text = "Developing the drawing information..."
        frmProgressBar1.Refresh()
        frmProgressBar1.PrgrsBar.Value = 40
        frmProgressBar1.PrgrsBar.Refresh()
        objInvApp.UserInterfaceManager.DoEvents()

        frmProgressBar1.lblProgress.Text = "Developing the drawing information..."
        frmProgressBar1.Refresh()
        frmProgressBar1.PrgrsBar.Value = 40
        frmProgressBar1.PrgrsBar.Refresh()
        objInvApp.UserInterfaceManager.DoEvents()

        Try
            ReadSCIMSettings()
        Catch myERROR As Exception
            MessageBox.Show("Getting SylaNia Settings: " & myERROR.ToString)
            frmProgressBar1.Close()
            Exit Sub
        End Try
        'Export the BOM to the DWG file path
        Try
            ' Only assemblies have a BOM to export; parts go straight on to part examination.
            If IsAssembly Then
                frmProgressBar1.lblProgress.Text = "Exporting the Bill of Materials..."
                frmProgressBar1.Refresh()
                frmProgressBar1.PrgrsBar.Value = 60
                frmProgressBar1.PrgrsBar.Refresh()
                objInvApp.UserInterfaceManager.DoEvents()
                BOMExport()
            End If
        Catch myERROR As Exception
            MessageBox.Show("Exporting the Bill of Materials: " & myERROR.ToString)
            frmProgressBar1.Close()
            Exit Sub
        End Try
        Try
            frmProgressBar1.lblProgress.Text = "Examining the Parts..."
            frmProgressBar1.Refresh()
            frmProgressBar1.PrgrsBar.Value = 70
            frmProgressBar1.PrgrsBar.Refresh()
            objInvApp.UserInterfaceManager.DoEvents()
            ' GetPartInfo runs inside this transaction. Aborting it after the DWG copy and the
            ' connect file are written rolls back whatever it changed in the document.
            oTransaction = oTransMgr.StartTransaction(Me.ActiveDoc, "Hide Parts")
            GetPartInfo(False)
        Catch myERROR As Exception
            MessageBox.Show("Examining Part/Assembly: " & myERROR.ToString)
            frmProgressBar1.Close()
            Exit Sub
        End Try
        Try
            ' Failures from here on abort the transaction before returning, so the document is
            ' returned to its state before part examination.
            SaveCopyAsDWG3D()
        Catch myERROR As Exception
            MessageBox.Show("Developing AutoCAD Drawing: " & myERROR.ToString)
            oTransaction.Abort()
            frmProgressBar1.Close()
            Exit Sub
        End Try
        Try
            frmProgressBar1.lblProgress.Text = "Developing SylaNia 3D Connect information..."
            frmProgressBar1.Refresh()
            frmProgressBar1.PrgrsBar.Value = 75
            frmProgressBar1.PrgrsBar.Refresh()
            objInvApp.UserInterfaceManager.DoEvents()
            ' The connect file is written only when part data was collected. With an empty list,
            ' no new temp.iscc is produced by this run.
            If PartInfo.Count > 0 Then
                WriteConnectFile()
            End If
        Catch myERROR As Exception
            MessageBox.Show("Writing Part Names: " & myERROR.ToString)
            oTransaction.Abort()
            frmProgressBar1.Close()
            Exit Sub
        End Try

        frmProgressBar1.lblProgress.Text = "Defining Features..."
        frmProgressBar1.Refresh()
        frmProgressBar1.PrgrsBar.Value = 80
        frmProgressBar1.PrgrsBar.Refresh()
        objInvApp.UserInterfaceManager.DoEvents()

        ' Rolls back the Hide Parts transaction now that the DWG and the connect file have been
        ' written from its state.
        oTransaction.Abort()

        ' Looks for running processes named acad. On Yes only the first one found is killed and
        ' any failure is ignored. On No the run ends before anything is sent to AutoCAD.
        Dim Procs() As System.Diagnostics.Process
        Procs = System.Diagnostics.Process.GetProcessesByName("acad")

        If (Procs.Length > 0) Then
            Select Case MsgBox("An instance of AutoCAD is currenty running" & Environment.NewLine & "Do you want SylaNia to shut this down?", MsgBoxStyle.YesNo, "Instance of AutoCAD Detected")
                Case MsgBoxResult.Yes
                    Try
                        Procs(0).Kill()
                    Catch ex As Exception
                    End Try
                Case MsgBoxResult.No
                    frmProgressBar1.Close()
                    frmProgressBar1.Dispose()
                    Exit Sub
            End Select
        End If
        RunSCIMinACAD(SCIMConnectACIM)
        frmProgressBar1.lblProgress.Text = "Finished all processes."
        frmProgressBar1.Refresh()
        frmProgressBar1.PrgrsBar.Value = 100
        frmProgressBar1.PrgrsBar.Refresh()
        objInvApp.UserInterfaceManager.DoEvents()

        frmProgressBar1.Close()
        frmProgressBar1.Dispose()

        ' The folder is opened through the shell only when AutoCAD asked for it (USERI4 = 1) and
        ' the reported path exists; any error is ignored.
        If ShowResultFolder Then
            Try
                If ResultFileFolder <> "" Then
                    If My.Computer.FileSystem.DirectoryExists(ResultFileFolder) Then
                        System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo(ResultFileFolder) With {.UseShellExecute = True})
                    End If
                End If
            Catch ex As Exception
            End Try
        End If

    End Sub
    Public Overrides Sub StopCommand()
        MyBase.StopCommand()
    End Sub
    Public Overrides Sub EnableInteraction()
        MyBase.EnableInteraction()
    End Sub
    Public Overrides Sub DisableInteraction()
        MyBase.DisableInteraction()

        ' Clear the status bar.
        m_interactionEvents.StatusBarText = String.Empty
    End Sub

    ''' <summary>
    ''' Debug trace that shows the message modally only when the common settings have DebugMode on,
    ''' and otherwise does nothing.
    ''' </summary>
    Private Sub dMsgBox(ByVal psMsg As String)
        If objCommonSettings.DebugMode = True Then
            MsgBox(psMsg, MsgBoxStyle.ApplicationModal)
        End If
    End Sub
    ''' <summary>
    ''' Looks up an installation ID in the current-user registry hive, then in the local-machine
    ''' hive, and compares Inventor's major version with the limit for that ID. An unknown or
    ''' missing ID returns False. The VB = Nothing test is also true for an empty string, so the
    ''' empty default for a missing value triggers the fallback too.
    ''' </summary>
    Private Function CheckSoftwareVersion() As Boolean
        Dim GUID As String = CType(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\BRAVINOR.COM\Applications\SylaNia3D", "ApplicationGUID", ""), String)
        If GUID = Nothing Then
            GUID = CType(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\BRAVINOR.COM\Applications\SylaNia3D", "ApplicationGUID", ""), String)
        End If

        ' The major version goes through a string and back to Integer. For example, a major
        ' version of 28 passes the limit of 29 but fails the limit of 27.
        Dim strInventorVersion As String = CStr(objInvApp.SoftwareVersion.Major)

        If GUID = "bb19aee3-5136-42d4-857a-5610cf341489" Then
            'AX version - compatible with Autodesk Inventor versions up to 29
            If CType(strInventorVersion, Integer) <= 29 Then
                Return True
            Else
                Return False
            End If

        ElseIf GUID = "f51c1aa6-7fa8-4086-809f-8c11ff1cebd7" Then
            'SX version - compatible with Autodesk Inventor versions up to 27
            If CType(strInventorVersion, Integer) <= 27 Then
                Return True
            Else
                Return False
            End If

        ElseIf GUID = "b4671b0f-98b6-4c37-a5d8-ad3477620fc0" Then
            'RX version - compatible with Autodesk Inventor versions up to 29
            If CType(strInventorVersion, Integer) <= 29 Then
                Return True
            Else
                Return False
            End If

        End If

        Return False
    End Function
    ''' <summary>
    ''' Exports the parts-only BOM view to c:\rcim_work\&lt;name&gt;_BOM.xls. Every exception
    ''' inside, including one from a file name without a dot, is swallowed, so ExecuteCommand's Bill
    ''' of Materials error message is never reached from here.
    ''' </summary>
    Private Sub BOMExport()

        Try
            Dim oCompDef As Inventor.AssemblyComponentDefinition
            Dim oAsmDoc As Inventor.AssemblyDocument
            oAsmDoc = objInvApp.ActiveDocument
            oCompDef = oAsmDoc.ComponentDefinition
            Dim oBOM As Inventor.BOM
            Dim oBOMView As Inventor.BOMView
            oBOM = oCompDef.BOM
            ' Sets the structured view to all levels and enables the parts-only view, which is
            ' what lets the Parts Only item be looked up by name.
            oBOM.StructuredViewFirstLevelOnly = False
            oBOM.PartsOnlyViewEnabled = True
            oBOMView = oBOM.BOMViews.Item("Parts Only")
            Dim oPath As String
            Dim oFile1 As String
            oFile1 = Me.ActiveDoc.FullFileName
            oPath = "c:\rcim_work"

            oFile1 = System.IO.Path.GetFileName(oFile1)

            ' Strips the extension and trailing spaces. For example, C:\Designs\Cabinet A .iam
            ' gives Cabinet A .iam, whose last dot is at index 10, so Substring yields Cabinet A
            ' followed by a space, and TrimEnd leaves Cabinet A. A name with no dot makes
            ' LastIndexOf return -1, and Substring then throws.
            Dim i As Integer = oFile1.LastIndexOf(".")
            oFile1 = oFile1.Substring(0, i)
            oFile1 = oFile1.TrimEnd(" ")

            DwgName = oPath & "\" & oFile1
            oFile1 = oPath & "\" & oFile1 & "_BOM.xls"

            ' Deleting first means that a skipped export leaves no BOM from an earlier run behind.
            If My.Computer.FileSystem.FileExists(oFile1) Then
                My.Computer.FileSystem.DeleteFile(oFile1)
            End If

            'Make sure Excel is available to export the BOM
            Dim oType As System.Type = System.Type.GetTypeFromProgID("Excel.Application")
            ' The export is attempted only when an Excel COM class is registered; otherwise no BOM
            ' file is written and no error is raised.
            If Not oType Is Nothing Then
                oBOMView.Export(oFile1, Inventor.FileFormatEnum.kMicrosoftExcelFormat)
            End If

        Catch myERROR As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Drives AutoCAD through clsWCFCommunicationLibrary: sets up command-line input, inserts the
    ''' exported DWG, matches units and view, starts the import and polls USERI3. Each block has its
    ''' own Try and later blocks still run after a failure. Failures report a stage: 1 path, 2
    ''' insert, 3 units, 4 view direction, 5 rotate, 6 viewpoint, 7 progress, 8 connect, 9 wait.
    ''' </summary>
    Private Sub RunSCIMinACAD(Optional ByVal SCIMConnectACIM As Boolean = False)

        Dim sProcName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
        Dim iStage As Integer = 0
        dMsgBox("Before objwcfcom creation")

        Dim objSCIMCom As New clsWCFCommunicationLibrary
        dMsgBox("After objwcfcom creation")
        iStage = 1
        Dim UnitStringType As String
        Dim UnitIntType As Inventor.UnitsTypeEnum
        Dim UnitMeasurementVar As String
        Dim Viewdir As Inventor.UnitVector
        Dim AcadCommand As String
        Dim DrwgPath As String
        Dim ActionString As String
        Dim bConnected As Boolean = False
        Try
            objInvApp.UserInterfaceManager.DoEvents()

            ' AutoCAD is given forward slashes, so c:\rcim_work\Cabinet A becomes
            ' c:/rcim_work/Cabinet A.dwg.
            DrwgPath = DwgName.Replace("\", "/")
            DrwgPath += ".dwg"
        Catch ex As Exception
            MsgBox(sProcName & " at stage " & iStage.ToString() & " in ValnoTiaCmd.vb has thrown an exception. The error data is displayed below. " & vbCrLf & ex.Message, MsgBoxStyle.ApplicationModal, Nothing)
        End Try
        iStage = iStage + 1

        Try


            'Send set up commands to cad
            dMsgBox("About to send first command")
            ' USERI3 is set to 1 first and stays there until the AutoCAD side returns it to 0,
            ' which is what the wait loop below checks. FILEDIA 0 makes file-taking commands read
            ' names from the command line instead of opening dialogs.
            objSCIMCom.SetVar("USERI3", "1")
            objSCIMCom.AcadSendCommand("FILEDIA 0 ")

            dMsgBox("first command sent")


            'Insert the drawing

            dMsgBox("Sending: -insert" & vbCr & "*" & DrwgPath & vbCr & "0,0,0" & vbCr & vbCr & vbCr)
            Dim parameters As New List(Of String) From {
                "_.insert",
                "*" & DrwgPath,
                "0,0,0",
                "",
                "",
                ""
            }
            ' The * prefix inserts the drawing exploded at the origin rather than as a block. The
            ' three trailing Enters accept the default scale and rotation prompts, with each vbCr
            ' acting as Enter.
            objSCIMCom.AcadSendCommand("-insert" & vbCr & "*" & DrwgPath & vbCr & "0,0,0" & vbCr & vbCr & vbCr)

            ' Blocks this thread for three seconds, without pumping messages, before the units are
            ' read.
            System.Threading.Thread.Sleep(3000)
            dMsgBox("Sent")
        Catch ex As Exception
            MsgBox(sProcName & " at stage " & iStage.ToString() & " in ValnoTiaCmd.vb has thrown an exception. The error data is displayed below. " & vbCrLf & ex.Message, MsgBoxStyle.ApplicationModal, Nothing)
        End Try
        iStage = iStage + 1
        Try
            ' Inventor's length units decide the target: inch or foot selects MEASUREMENT 0 with
            ' -dwgunits answered 1, anything else MEASUREMENT 1 with 3. When AutoCAD's current
            ' MEASUREMENT holds the opposite value, an extra Y and Enter are appended. For metric
            ' documents, -dwgunits is sent only on Inventor major version 21 or later.
            Dim oUOMs = ActiveDoc.UnitsOfMeasure
            UnitIntType = oUOMs.LengthUnits              'Get Int Value
            UnitStringType = oUOMs.GetStringFromType(UnitIntType)

            If UnitStringType.ToUpper = "INCH" Or UnitStringType.ToUpper = "FOOT" Then
                UnitMeasurementVar = "MEASUREMENT 0 "
                If objSCIMCom.GetVar("MEASUREMENT") = "1" Then
                    objSCIMCom.AcadSendCommand("-dwgunits" & vbCr & "1" & vbCr & vbCr & vbCr & vbCr & "N" & vbCr & "Y" & vbCr & vbCr)
                Else
                    objSCIMCom.AcadSendCommand("-dwgunits" & vbCr & "1" & vbCr & vbCr & vbCr & vbCr & "N" & vbCr)
                End If
            Else
                UnitMeasurementVar = "MEASUREMENT 1 "

                If objInvApp.SoftwareVersion.Major >= 21 Then
                    If objSCIMCom.GetVar("MEASUREMENT") = "0" Then
                        objSCIMCom.AcadSendCommand("-dwgunits" & vbCr & "3" & vbCr & vbCr & vbCr & vbCr & "N" & vbCr & "Y" & vbCr & vbCr)
                    Else
                        objSCIMCom.AcadSendCommand("-dwgunits" & vbCr & "3" & vbCr & vbCr & vbCr & vbCr & "N" & vbCr)
                    End If
                End If
            End If
            ' In both branches MEASUREMENT is sent after -dwgunits, with its trailing space acting
            ' as Enter.
            objSCIMCom.AcadSendCommand(UnitMeasurementVar)
        Catch ex As Exception
            MsgBox(sProcName & " at stage " & iStage.ToString() & " in ValnoTiaCmd.vb has thrown an exception. The error data is displayed below. " & vbCrLf & ex.Message, MsgBoxStyle.ApplicationModal, Nothing)
        End Try
        iStage = iStage + 1

        Try
            ' The ground plane front direction comes from the assembly or part display settings; a
            ' sheet metal document is a part document, so the Else branch covers it.
            If IsAssembly Then
                Viewdir = CType(ActiveDoc, Inventor.AssemblyDocument).DisplaySettings.GroundPlaneSettings.FrontDirection
            Else
                Viewdir = CType(ActiveDoc, Inventor.PartDocument).DisplaySettings.GroundPlaneSettings.FrontDirection
            End If
        Catch ex As Exception
            MsgBox(sProcName & " at stage " & iStage.ToString() & " in ValnoTiaCmd.vb has thrown an exception. The error data is displayed below. " & vbCrLf & ex.Message, MsgBoxStyle.ApplicationModal, Nothing)
        End Try
        iStage = iStage + 1
        Try
            ' When the front direction has almost no Y component (below 0.0001), everything is
            ' rotated 90 degrees about the X axis through the origin. For example, a front
            ' direction of (0, 0, 1) triggers the rotation, while (0, -1, 0) does not.
            If Math.Abs(Viewdir.Y) < 1.0E-04 Then
                AcadCommand = "Rotate3D" & vbCr & "all" & vbCr & vbCr & "Xaxis" & vbCr & "0,0,0" & vbCr & "90" & vbCr
                objSCIMCom.AcadSendCommand(AcadCommand)
            End If
        Catch ex As Exception
            MsgBox(sProcName & " at stage " & iStage.ToString() & " in ValnoTiaCmd.vb has thrown an exception. The error data is displayed below. " & vbCrLf & ex.Message, MsgBoxStyle.ApplicationModal, Nothing)
        End Try
        iStage = iStage + 1
        Try
            ' Views the model from (1,-1,1) toward the origin before zooming to extents. Unlike
            ' the other steps, the zoom is sent outside a Try block, so its exception carries no
            ' stage number.
            AcadCommand = "-Vpoint" & vbCr & "1,-1,1" & vbCr
            objSCIMCom.AcadSendCommand(AcadCommand)
        Catch ex As Exception
            MsgBox(sProcName & " at stage " & iStage.ToString() & " in ValnoTiaCmd.vb has thrown an exception. The error data is displayed below. " & vbCrLf & ex.Message, MsgBoxStyle.ApplicationModal, Nothing)
        End Try
        objSCIMCom.AcadSendCommand("ZOOM EXTENTS ")
        iStage = iStage + 1
        Try
            frmProgressBar1.lblProgress.Text = "Defining Features..."
            frmProgressBar1.Refresh()
            frmProgressBar1.PrgrsBar.Value = 80
            frmProgressBar1.PrgrsBar.Refresh()
            objInvApp.UserInterfaceManager.DoEvents()
        Catch ex As Exception
            MsgBox(sProcName & " at stage " & iStage.ToString() & " in ValnoTiaCmd.vb has thrown an exception. The error data is displayed below. " & vbCrLf & ex.Message, MsgBoxStyle.ApplicationModal, Nothing)
        End Try

        iStage = iStage + 1
        Try
            ' Handshake values are reset before connecting, so what is read afterwards comes from
            ' this import: USERI4 goes to 0 and USERS3 and USERS4 to empty. USERS2 gets ACIM when
            ' requested; otherwise its prompt gets a bare Enter.
            ResultFileFolder = ""
            objSCIMCom.SetVar("USERI4", "0")

            If SCIMConnectACIM Then
                objSCIMCom.AcadSendCommand("USERS2" & vbCr & "ACIM" & vbCr)
            Else
                objSCIMCom.AcadSendCommand("USERS2" & vbCr & vbCr)
            End If

            objSCIMCom.SetVar("USERS3", "")
            objSCIMCom.SetVar("USERS4", "")

            bConnected = objSCIMCom.SCIMCONNECT()
            ' An import that did not start never sets USERI3 back to 0, so it is reported here and
            ' not waited for.
            If bConnected = False Then Throw New Exception("AutoCAD did not start the SylaNia 3D import.")
        Catch ex As Exception
            MsgBox(sProcName & " at stage " & iStage.ToString() & " in ValnoTiaCmd.vb has thrown an exception. The error data is displayed below. " & vbCrLf & ex.Message, MsgBoxStyle.ApplicationModal, Nothing)
        End Try
        ' The three-second pause happens whether or not the connection succeeded.
        System.Threading.Thread.Sleep(3000)
        iStage = iStage + 1
        Try
            ' Once the import has started, waits until USERI3 reads "0". A failed read also gives "0".
            While bConnected AndAlso objSCIMCom.GetVar("USERI3") <> "0" '(0:No Scim Import/Export in AutoCAD happening)
                ' Polls once a second, and Application.DoEvents keeps the progress form painting
                ' while this thread waits. The loop has no iteration limit.
                System.Threading.Thread.Sleep(1000)
                Application.DoEvents()
            End While
        Catch ex As Exception
            MsgBox(sProcName & " at stage " & iStage.ToString() & " in ValnoTiaCmd.vb has thrown an exception. The error data is displayed below. " & vbCrLf & ex.Message, MsgBoxStyle.ApplicationModal, Nothing)
        End Try
        ' Results are read after the wait: USERS3 is an action string, USERI4 decides whether to
        ' open a folder, and USERS4 names that folder. USERI4's string is converted implicitly to
        ' Integer, so "1" becomes 1.
        ActionString = objSCIMCom.GetVar("USERS3")
        Dim ShowResultBoxNumber As Integer = objSCIMCom.GetVar("USERI4")
        ResultFileFolder = objSCIMCom.GetVar("USERS4")
        If ShowResultBoxNumber = 0 Then
            Me.ShowResultFolder = False
        ElseIf ShowResultBoxNumber = 1 Then
            Me.ShowResultFolder = True
        End If


        ' Not binds only to the comparison. AutoCAD is closed unless it returned KEEP AUTOCAD
        ' RUNNING, and always when the ACIM option was used. Only the first acad process found is
        ' killed, and errors are ignored.
        If Not (ActionString = "KEEP AUTOCAD RUNNING") Or SCIMConnectACIM Then
            Dim Procs() As System.Diagnostics.Process
            Procs = System.Diagnostics.Process.GetProcessesByName("acad")
            Try
                If Procs.Length > 0 Then
                    Procs(0).Kill()
                End If
            Catch ex As Exception
            End Try
            ' The label shows the current USERI3 value next to the action string.
            frmProgressBar1.lblProgress.Text = "Waiting for AutoCAD to close..." & objSCIMCom.GetVar("USERI3") & " " & ActionString
            frmProgressBar1.Refresh()
            frmProgressBar1.PrgrsBar.Value = 100
            frmProgressBar1.PrgrsBar.Refresh()
            objInvApp.UserInterfaceManager.DoEvents()

        End If

    End Sub
    ''' <summary>
    ''' Writes a copy named c:\rcim_work\&lt;name&gt;.stp through the translator add-in with this ID
    ''' and sets DwgName on the way. Nothing is saved when the translator reports no save-copy
    ''' options.
    ''' </summary>
    Private Sub SaveCopyAsStep()
        Dim SaveCopyAsAddIn As Inventor.TranslatorAddIn
        ActiveDoc = objInvApp.ActiveDocument
        SaveCopyAsAddIn =
            objInvApp.ApplicationAddIns.ItemById("{90AF7F40-0C01-11D5-8E83-0010B541CD80}")
        Dim context As Inventor.TranslationContext
        context = objInvApp.TransientObjects.CreateTranslationContext
        Dim options As Inventor.NameValueMap
        options = objInvApp.TransientObjects.CreateNameValueMap
        Dim oTO As Inventor.TransientObjects
        oTO = objInvApp.TransientObjects

        If SaveCopyAsAddIn.HasSaveCopyAsOptions(objInvApp.ActiveDocument,
                                                context, options) Then
            ' The options map is filled by HasSaveCopyAsOptions, so ApplicationProtocolType is set
            ' only inside this branch.
            options.Value("ApplicationProtocolType") = 3
            context.Type =
                Inventor.IOMechanismEnum.kFileBrowseIOMechanism
            Dim oData As Inventor.DataMedium
            oData = oTO.CreateDataMedium
            Dim oFile1, oPath As String
            oFile1 = Me.ActiveDoc.FullFileName
            oPath = "c:\rcim_work"

            oFile1 = System.IO.Path.GetFileName(oFile1)

            Dim i As Integer = oFile1.LastIndexOf(".")
            oFile1 = oFile1.Substring(0, i)
            oFile1 = oFile1.TrimEnd(" ")

            DwgName = oPath & "\" & oFile1

            oFile1 = oPath & "\" & oFile1 & ".stp"

            oData.FileName = oFile1

            SaveCopyAsAddIn.SaveCopyAs(objInvApp.ActiveDocument,
                                       context, options, oData)
        End If
    End Sub
    ''' <summary>
    ''' Saves the active document as c:\rcim_work\&lt;name&gt;.dwg through the translator add-in
    ''' with this ID and sets DwgName, which RunSCIMinACAD later inserts. Solids are requested and
    ''' surfaces and sketches excluded when the translator offers options; otherwise its defaults
    ''' apply and the copy is still written.
    ''' </summary>
    Private Sub SaveCopyAsDWG3D()
        Dim SaveCopyAsAddIn As Inventor.TranslatorAddIn
        ActiveDoc = objInvApp.ActiveDocument
        SaveCopyAsAddIn = objInvApp.ApplicationAddIns.ItemById("{C24E3AC2-122E-11D5-8E91-0010B541CD80}")

        Dim oTO As Inventor.TransientObjects
        oTO = objInvApp.TransientObjects

        Dim context As Inventor.TranslationContext
        context = oTO.CreateTranslationContext
        context.Type = Inventor.IOMechanismEnum.kFileBrowseIOMechanism

        Dim options As Inventor.NameValueMap
        options = oTO.CreateNameValueMap

        If SaveCopyAsAddIn.HasSaveCopyAsOptions(Me.ActiveDoc, context, options) Then
            options.Value("Solid") = True
            options.Value("Surface") = False
            options.Value("Sketch") = False
        End If

        Dim oData As Inventor.DataMedium
        oData = oTO.CreateDataMedium
        Dim oFile1, oPath As String
        ' Uses the same name derivation as BOMExport, but here a name without a dot throws out to
        ' ExecuteCommand, which reports it as a drawing failure.
        oFile1 = Me.ActiveDoc.FullFileName
        oPath = "c:\rcim_work"
        oFile1 = System.IO.Path.GetFileName(oFile1)

        Dim i As Integer = oFile1.LastIndexOf(".")
        oFile1 = oFile1.Substring(0, i)
        oFile1 = oFile1.TrimEnd(" ")

        DwgName = oPath & "\" & oFile1
        oFile1 = oPath & "\" & oFile1 & ".dwg"
        oData.FileName = oFile1

        ' Creates c:\rcim_work on first use so SaveCopyAs has a target folder.
        If Not System.IO.Directory.Exists(oPath) Then
            System.IO.Directory.CreateDirectory(oPath)
        End If
        SaveCopyAsAddIn.SaveCopyAs(Me.ActiveDoc, context, options, oData)
    End Sub

    ''' <summary>
    ''' Deletes and recreates C:\rcim_work\temp.iscc, then writes three header lines and twenty
    ''' lines per part: four fields followed by the sixteen labels.
    ''' </summary>
    Private Sub WriteConnectFile()
        'This writes a file called temp.iscc which is in the form:
        'Inventor-SylaNia 3D Connection file
        'c:\rcim_work\partname.dwg
        'date: year, month, day, hour and minute run together
        'then for each part:
        'partname
        'stock
        'grain direction
        'material
        'one line for each of the 16 labels
        Dim sPartName As String
        Dim sStockName As String = ""
        Dim dGrain As Double
        Dim sMaterial As String
        Dim oPart As PartData
        Dim tempFile As String
        Dim DwgFile As String
        Dim DB As String
        Dim LabelSize = 16

        'Write the temp.iscc file
        If Not System.IO.Directory.Exists("C:\rcim_work") Then
            System.IO.Directory.CreateDirectory("C:\rcim_work")
        End If
        ' Unlike the path sent to AutoCAD, this keeps the backslash form, e.g.
        ' c:\rcim_work\Cabinet A.dwg.
        DwgFile = DwgName & ".dwg"
        tempFile = "C:\rcim_work\temp.iscc"
        If My.Computer.FileSystem.FileExists(tempFile) Then
            My.Computer.FileSystem.DeleteFile(tempFile)
        End If

        Using objWriter As New System.IO.StreamWriter(tempFile)
            objWriter.WriteLine("Inventor-SylaNia 3D Connection file")
            objWriter.WriteLine(DwgFile)
            ' The parts are not zero-padded, so the length varies: month 3, day 14, hour 9 and
            ' minute 5 add 31495 after the year digits.
            DB = String.Concat(New String() {CStr(Date.Now.Year), CStr(Date.Now.Month), CStr(Date.Now.Day), CStr(Date.Now.Hour), CStr(Date.Now.Minute)})
            objWriter.WriteLine(DB)
            For Each oPart In PartInfo
                sPartName = oPart.PartName
                sStockName = oPart.Stock
                dGrain = oPart.GrainDirection
                sMaterial = oPart.Material
                objWriter.WriteLine(sPartName)
                objWriter.WriteLine(sStockName)
                ' CStr formats the grain value with the current culture, so the decimal separator
                ' can be a comma on some systems.
                objWriter.WriteLine(CStr(dGrain))
                objWriter.WriteLine(sMaterial)
                ' Label is read for indexes 0 through 15 on every part, giving exactly sixteen
                ' lines per part.
                For i As Integer = 0 To LabelSize - 1
                    objWriter.WriteLine(oPart.Label(i))
                Next
            Next
            objWriter.Close()
        End Using
    End Sub
End Class
