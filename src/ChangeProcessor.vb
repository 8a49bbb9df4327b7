''' <summary>
''' Wraps the host's change processor on behalf of a ChangeRequest, so SetParentRequest has to come
''' before Connect, because both handlers forward to the parent. Connect creates the host processor
''' from the change definition, hooks OnExecute and OnTerminate, then executes it on the document.
''' OnExecute passes the document, context and ByRef success flag to the parent. OnTerminate calls
''' the parent's Terminate, which calls Disconnect to unhook both handlers.
''' </summary>
Class ChangeProcessor
    Private m_changeProcessor As Inventor.ChangeProcessor
    Private m_parentRequest As ChangeRequest

    Public Sub New()
        m_changeProcessor = Nothing
        m_parentRequest = Nothing
    End Sub

    Public Sub SetParentRequest(ByVal parentRequest As ChangeRequest)
        m_parentRequest = parentRequest
    End Sub

    ''' <summary>
    ''' Takes the host's change processor from the change definition, hooks its events to the
    ''' handlers below and runs it on the document.
    ''' </summary>
    Public Sub Connect(ByVal application As Inventor.Application, ByVal changeDefinition As Object, ByVal document As Inventor._Document)
        m_changeProcessor = changeDefinition.CreateChangeProcessor()
        ' Both handlers are attached before Execute so that events raised while the change runs
        ' already reach the parent.
        AddHandler m_changeProcessor.OnExecute, AddressOf ChangeProcessorEvents_OnExecute
        AddHandler m_changeProcessor.OnTerminate, AddressOf ChangeProcessorEvents_OnTerminate
        m_changeProcessor.Execute(document)
    End Sub

    Public Sub Disconnect()
        RemoveHandler m_changeProcessor.OnExecute, AddressOf ChangeProcessorEvents_OnExecute
        RemoveHandler m_changeProcessor.OnTerminate, AddressOf ChangeProcessorEvents_OnTerminate
        m_changeProcessor = Nothing
    End Sub


    Public Sub ChangeProcessorEvents_OnExecute(Document As Inventor._Document, Context As Inventor.NameValueMap, ByRef Succeeded As Boolean)

        m_parentRequest.OnExecute(Document, Context, Succeeded)

    End Sub


    Public Sub ChangeProcessorEvents_OnTerminate()

        m_parentRequest.Terminate()

    End Sub
End Class
