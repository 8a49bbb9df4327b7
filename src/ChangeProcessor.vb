''' <summary>
''' Passes change processor events on to the request that owns it. SetParentRequest must be called
''' first, or both handlers fail on Nothing.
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


    Public Sub ChangeProcessorEvents_OnExecute(Document As Inventor._Document, Context As Inventor.NameValueMap, ByRef Succeeded As Boolean)

        m_parentRequest.OnExecute(Document, Context, Succeeded)

    End Sub


    Public Sub ChangeProcessorEvents_OnTerminate()

        m_parentRequest.Terminate()

    End Sub
End Class
