' Opens the add-in's compiled help file when its button is run, as a command that starts and
' finishes in one pass. ButtonDefinition_OnExecute stops a run still marked active, then calls
' StartCommand. StartCommand does the base start, subscribes to selection, enables interaction and
' records the active document if there is one. It then opens the help, disables interaction and
' stops. The document fields get filled along the way, but opening the help reads none of them.
Imports Inventor

Class SylaNia3DHelp
    Inherits Command
    Private Const MODULE_NAME As String = "SylaNia3DHelp.vb"
#Region " Private member variables "

    Private m_ActiveDoc As Inventor.Document = Nothing
    Private m_AssemblyDocument As Inventor.AssemblyDocument = Nothing
    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False, so IsAssembly starts out False.
    ''' </summary>
    Private m_IsAssembly As Boolean = Nothing
    Private objDocCollection As Inventor.Documents = Nothing
    Private m_DwgName As String = Nothing
    Private frmProgressBar1 As frmProgressBar = Nothing
    Private m_ResultFileFolder As String
    Private m_ShowResultFolder As Boolean

#End Region

    Public Sub New()
        MyBase.New()
        m_ResultFileFolder = ""
        m_ShowResultFolder = False

    End Sub

#Region " Properties "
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
            AssemblyDocument = m_AssemblyDocument
        End Get
        Set(ByVal value As Inventor.AssemblyDocument)
            m_AssemblyDocument = value
        End Set
    End Property

    Private Property IsAssembly As Boolean
        Get
            IsAssembly = m_IsAssembly
        End Get
        Set(ByVal value As Boolean)
            m_IsAssembly = value
        End Set
    End Property

    Private Property ActiveDoc() As Inventor.Document
        Get
            ActiveDoc = m_ActiveDoc
        End Get
        Set(ByVal value As Inventor.Document)
            m_ActiveDoc = value
            ' The setter reads DocumentType on the value, so it must not be given Nothing. A
            ' non-assembly only clears IsAssembly, and AssemblyDocument keeps whatever assembly
            ' was stored before.
            If m_ActiveDoc.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
                AssemblyDocument = m_ActiveDoc
                IsAssembly = True
            Else
                IsAssembly = False
            End If
        End Set
    End Property

    Private Property ResultFileFolder() As String
        Get
            ResultFileFolder = m_ResultFileFolder
        End Get
        Set(ByVal value As String)
            m_ResultFileFolder = value
        End Set
    End Property

    Private Property ShowResultFolder() As Boolean
        Get
            ShowResultFolder = m_ShowResultFolder
        End Get
        Set(ByVal value As Boolean)
            m_ShowResultFolder = value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' This routine initializes the command
    ''' </summary>
    ''' <param name="context">As NameValueMap object passed from Inventor. Can be used to determine under which
    ''' circumstances the command was executed.</param>
    Protected Overrides Sub ButtonDefinition_OnExecute(Context As NameValueMap)
        Dim env As Inventor.Environment

        ' Check whether "StopCommand" is executed 
        ' if yes exit the Command
        env = m_application.UserInterfaceManager.ActiveEnvironment
        ' A run still marked active is stopped first, so the base start and stop calls stay
        ' paired.
        If m_commandIsRunning Then
            StopCommand()
        End If
        StartCommand()

    End Sub

    Public Overrides Sub StartCommand()
        MyBase.StartCommand()

        ' Selection and interaction are only set up for the span of this method, since the help
        ' call and the stop follow straight away.
        SubscribeToEvent(InteractionTypeEnum.kSelection)

        EnableInteraction()

        ' The setter reads DocumentType, so it is skipped when no document is active; the help
        ' needs none.
        If PublicFunctions.objInvApp.ActiveDocument IsNot Nothing Then ActiveDoc = PublicFunctions.objInvApp.ActiveDocument

        ' The argument is passed, but the override below does not read it.
        ExecuteCommand(False)

        DisableInteraction()

        StopCommand()
    End Sub

    ''' <summary>
    ''' This routine does an interaction with the user
    ''' </summary>
    Public Overrides Sub ExecuteCommand(Optional SCIMConnectACIM As Boolean = False)

        ' The folder is joined directly to the file name, so AppFolder has to end with a path
        ' separator. A Nothing parent leaves the help window without an owner form.
        Help.ShowHelp(Nothing, PublicFunctions.AppFolder & "SylaNia3D.chm")
    End Sub

    Public Overrides Sub StopCommand()
        MyBase.StopCommand()
    End Sub

    Public Overrides Sub EnableInteraction()
        MyBase.EnableInteraction()
    End Sub

    Public Overrides Sub DisableInteraction()
        MyBase.DisableInteraction()

        ' Clears the status bar text after the base class has disabled interaction.
        m_interactionEvents.StatusBarText = String.Empty

    End Sub

    ''' <summary>
    ''' Shows the message only when the common settings have debug mode on, and does nothing
    ''' otherwise.
    ''' </summary>
    Private Sub dMsgBox(ByVal psMsg As String)


        If PublicFunctions.objCommonSettings.DebugMode Then
            MsgBox(psMsg)
        End If

    End Sub

End Class
