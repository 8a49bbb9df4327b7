''' <summary>
''' Holds the selection interaction type that a command subscribes to.
''' </summary>
Public Class Interaction
    Public Enum InteractionTypeEnum
        kSelection
    End Enum
End Class

''' <summary>
''' Base of the add-in's four commands: it owns the command's button definition, whose OnExecute
''' reaches ButtonDefinition_OnExecute, and the interaction with the host while the command runs.
''' </summary>
Public MustInherit Class Command
    Inherits Interaction

    Protected m_application As Inventor.Application
    Protected m_commandIsRunning As Boolean = False
    Protected m_interactionEvents As Inventor.InteractionEvents
    Private m_buttonDefinition As Inventor.ButtonDefinition

    Public ReadOnly Property ButtonDefinition As Inventor.ButtonDefinition
        Get
            Return m_buttonDefinition
        End Get
    End Property

    ''' <summary>
    ''' Creates the command's button definition under the add-in's client id.
    ''' </summary>
    Public Sub CreateButton(ByVal application As Inventor.Application, ByVal displayName As String, ByVal internalName As String, ByVal clientId As String)
        m_application = application
        m_buttonDefinition = application.CommandManager.ControlDefinitions.AddButtonDefinition(displayName, internalName, Inventor.CommandTypesEnum.kNonShapeEditCmdType, clientId, displayName, displayName)
        AddHandler m_buttonDefinition.OnExecute, AddressOf ButtonDefinition_OnExecute
    End Sub

    Protected MustOverride Sub ButtonDefinition_OnExecute(ByVal context As Inventor.NameValueMap)

    Public MustOverride Sub ExecuteCommand(Optional SCIMConnectACIM As Boolean = False)

    Public Overridable Sub StartCommand()
        m_interactionEvents = m_application.CommandManager.CreateInteractionEvents()
        m_commandIsRunning = True
    End Sub

    Public Overridable Sub StopCommand()
        m_interactionEvents = Nothing
        m_commandIsRunning = False
    End Sub

    Public Overridable Sub EnableInteraction()
        m_interactionEvents.Start()
    End Sub

    Public Overridable Sub DisableInteraction()
        m_interactionEvents.Stop()
    End Sub

    Public Sub SubscribeToEvent(ByVal interactionType As InteractionTypeEnum)
        If interactionType = InteractionTypeEnum.kSelection Then m_interactionEvents.SelectionActive = True
    End Sub
End Class
