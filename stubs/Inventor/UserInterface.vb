' Stand-in for the CAD host's (Inventor's) API: the user interface. Ribbons, panels, command bars
' and button definitions record what an add-in adds; the host program raises the events.
Namespace Inventor

    ''' <summary>
    ''' Items looked up by name; the host makes an item the first time its name is asked for.
    ''' </summary>
    Public Class NamedItems(Of T)
        Implements IEnumerable(Of T)
        Private ReadOnly m_items As New Dictionary(Of String, T)
        Private ReadOnly m_create As Func(Of String, T)

        Friend Sub New(create As Func(Of String, T))
            m_create = create
        End Sub

        Default Public ReadOnly Property Item(name As String) As T
            Get
                ' A name not seen before makes and keeps a new item in this stub, whereas Inventor
                ' raises an error for an environment, ribbon, tab or command bar name that it does
                ' not know.
                If Not m_items.ContainsKey(name) Then m_items(name) = m_create(name)
                Return m_items(name)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return m_items.Values.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class UserInterfaceManager
        Public ReadOnly Property UserInterfaceEvents As New UserInterfaceEvents
        Public ReadOnly Property Environments As New NamedItems(Of Environment)(Function(name) New Environment With {.InternalName = name})
        Public Property ActiveEnvironment As Environment
        Public ReadOnly Property Ribbons As New Ribbons
        Public ReadOnly Property CommandBars As New NamedItems(Of CommandBar)(Function(name) New CommandBar With {.InternalName = name})

        Public Sub DoEvents()
            System.Windows.Forms.Application.DoEvents()
        End Sub
    End Class

    Public Class Environment
        Public Property InternalName As String
    End Class

    Public Enum EnvironmentStateEnum
        kActivateEnvironmentState
        kTerminateEnvironmentState
        kSuspendEnvironmentState
        kResumeEnvironmentState
    End Enum

    Public Delegate Sub UserInterfaceEventsSink_OnResetCommandBarsEventHandler(CommandBars As ObjectsEnumerator, Context As NameValueMap)
    Public Delegate Sub UserInterfaceEventsSink_OnEnvironmentChangeEventHandler(Environment As Environment, EnvironmentState As EnvironmentStateEnum, BeforeOrAfter As EventTimingEnum, Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)
    Public Delegate Sub UserInterfaceEventsSink_OnResetRibbonInterfaceEventHandler(Context As NameValueMap)

    ''' <summary>
    ''' The host program calls the three Raise methods where the host would fire the events.
    ''' </summary>
    Public Class UserInterfaceEvents
        Public Event OnResetCommandBars As UserInterfaceEventsSink_OnResetCommandBarsEventHandler
        Public Event OnEnvironmentChange As UserInterfaceEventsSink_OnEnvironmentChangeEventHandler
        Public Event OnResetRibbonInterface As UserInterfaceEventsSink_OnResetRibbonInterfaceEventHandler

        Public Sub RaiseResetCommandBars(commandBars As ObjectsEnumerator)
            RaiseEvent OnResetCommandBars(commandBars, New NameValueMap)
        End Sub

        ''' <summary>
        ''' Returns the handling code that the handlers answered.
        ''' </summary>
        Public Function RaiseEnvironmentChange(environment As Environment, state As EnvironmentStateEnum) As HandlingCodeEnum
            Dim handlingCode As HandlingCodeEnum = HandlingCodeEnum.kEventHandled
            ' Handlers are called once, with kAfter only, whereas Inventor raises this event both
            ' before and after the change, with kBefore and kAfter.
            RaiseEvent OnEnvironmentChange(environment, state, EventTimingEnum.kAfter, New NameValueMap, handlingCode)
            Return handlingCode
        End Function

        Public Sub RaiseResetRibbonInterface()
            RaiseEvent OnResetRibbonInterface(New NameValueMap)
        End Sub
    End Class

    Public Class Ribbons
        Inherits NamedItems(Of Ribbon)

        Friend Sub New()
            MyBase.New(Function(name) New Ribbon With {.InternalName = name})
        End Sub
    End Class

    Public Class Ribbon
        Public Property InternalName As String
        Public ReadOnly Property RibbonTabs As New NamedItems(Of RibbonTab)(Function(name) New RibbonTab With {.InternalName = name})
    End Class

    Public Class RibbonTab
        Public Property InternalName As String
        Public ReadOnly Property RibbonPanels As New RibbonPanels
    End Class

    Public Class RibbonPanels
        Inherits List(Of RibbonPanel)

        ''' <summary>
        ''' TargetPanelInternalName and InsertBeforeTargetPanel are ignored and the panel is always
        ''' appended at the end, unlike Inventor, which places it next to the named target panel.
        ''' </summary>
        Public Overloads Function Add(DisplayName As String, InternalName As String, ClientId As String, Optional TargetPanelInternalName As String = "", Optional InsertBeforeTargetPanel As Boolean = False) As RibbonPanel
            Dim panel As New RibbonPanel With {.DisplayName = DisplayName, .InternalName = InternalName, .ClientId = ClientId}
            Add(panel)
            Return panel
        End Function
    End Class

    Public Class RibbonPanel
        Public Property DisplayName As String
        Public Property InternalName As String
        Public Property ClientId As String
        Public ReadOnly Property CommandControls As New CommandControls
    End Class

    Public Class CommandControls
        Inherits List(Of CommandControl)

        Public Function AddButton(ButtonDefinition As ButtonDefinition, Optional UseLargeIcon As Boolean = False, Optional ShowText As Boolean = False) As CommandControl
            Dim control As New CommandControl With {.ControlDefinition = ButtonDefinition, .UseLargeIcon = UseLargeIcon, .ShowText = ShowText}
            Add(control)
            Return control
        End Function
    End Class

    Public Class CommandControl
        Public Property ControlDefinition As ButtonDefinition
        Public Property UseLargeIcon As Boolean
        Public Property ShowText As Boolean
    End Class

    Public Class CommandBar
        Public Property InternalName As String
        Public ReadOnly Property Controls As New CommandBarControls
    End Class

    Public Class CommandBarControls
        Inherits List(Of ButtonDefinition)

        Public Sub AddButton(ButtonDefinition As ButtonDefinition)
            Add(ButtonDefinition)
        End Sub
    End Class

    Public Enum CommandTypesEnum
        kShapeEditCmdType
        kQueryOnlyCmdType
        kFilePropertyEditCmdType
        kNonShapeEditCmdType
    End Enum

    Public Class CommandManager
        Public ReadOnly Property ControlDefinitions As New ControlDefinitions

        Public Function CreateInteractionEvents() As InteractionEvents
            Return New InteractionEvents
        End Function
    End Class

    Public Class ControlDefinitions
        Inherits List(Of ButtonDefinition)

        ''' <summary>
        ''' An InternalName already in the list is added again here, whereas Inventor's
        ''' AddButtonDefinition fails on a duplicate internal name.
        ''' </summary>
        Public Function AddButtonDefinition(DisplayName As String, InternalName As String, Classification As CommandTypesEnum, ClientId As String, DescriptionText As String, ToolTipText As String) As ButtonDefinition
            Dim definition As New ButtonDefinition With {.DisplayName = DisplayName, .InternalName = InternalName, .Classification = Classification, .ClientId = ClientId, .DescriptionText = DescriptionText, .ToolTipText = ToolTipText}
            Add(definition)
            Return definition
        End Function
    End Class

    Public Delegate Sub ButtonDefinitionSink_OnExecuteEventHandler(Context As NameValueMap)

    Public Class ButtonDefinition
        Public Event OnExecute As ButtonDefinitionSink_OnExecuteEventHandler
        Public Property DisplayName As String
        Public Property InternalName As String
        Public Property Classification As CommandTypesEnum
        Public Property ClientId As String
        Public Property DescriptionText As String
        Public Property ToolTipText As String
        Public Property Enabled As Boolean = True

        ''' <summary>
        ''' Presses the button: an enabled button raises OnExecute.
        ''' </summary>
        Public Sub Execute()
            If Enabled Then RaiseEvent OnExecute(New NameValueMap)
        End Sub
    End Class

    Public Class InteractionEvents
        Public Property StatusBarText As String = ""
        Public Property SelectionActive As Boolean
        Public ReadOnly Property Running As Boolean

        Public Sub Start()
            _Running = True
        End Sub

        Public Sub [Stop]()
            _Running = False
        End Sub
    End Class

End Namespace
