Class ChangeRequest
    Private m_changeProcessor As ChangeProcessor

    Public Sub New()
        m_changeProcessor = Nothing
    End Sub

    ''' <summary>
    ''' The base version does nothing. A derived request overrides it to apply the change, and
    ''' sets succeeded to False when the change failed.
    ''' </summary>
    Public Overridable Sub OnExecute(ByVal document As Inventor.Document, ByVal context As Inventor.NameValueMap, ByRef succeeded As Boolean)

    End Sub

    Public Sub Execute(ByVal application As Inventor.Application, ByVal changeDefinition As Object, ByVal document As Inventor._Document)

        ' Each Execute call creates a new processor, which replaces any earlier one.
        m_changeProcessor = New ChangeProcessor()
        m_changeProcessor.SetParentRequest(Me)

        m_changeProcessor.Connect(application, changeDefinition, document)

    End Sub

    Public Sub Terminate()

        ' Calling Terminate again, or before Execute, does nothing.
        If m_changeProcessor IsNot Nothing Then
            m_changeProcessor.Disconnect()
            m_changeProcessor = Nothing
        End If

    End Sub
End Class
