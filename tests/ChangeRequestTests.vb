Imports System.Reflection
Imports Xunit

Public Class ChangeRequestTests

    ''' <summary>
    ''' A caller's request: it changes the document's description and reports the outcome it is given.
    ''' </summary>
    Private Class DescriptionRequest
        Inherits ChangeRequest

        ''' <summary>
        ''' Handed back through the ByRef succeeded argument, letting one request object be run as
        ''' both a success and a failure.
        ''' </summary>
        Public Succeeds As Boolean = True

        Public Overrides Sub OnExecute(ByVal document As Inventor.Document, ByVal context As Inventor.NameValueMap, ByRef succeeded As Boolean)
            document.PropertySets.Item("Design Tracking Properties").Item("Description").Value = "Changed by request"
            succeeded = Succeeds
        End Sub
    End Class

    <Fact>
    Public Sub ExecuteRunsTheRequestThroughTheChangeProcessorWhoseEndTerminatesIt()
        Dim session = StartOn("Side.ipt")
        Dim document As Inventor.Document = session.Application.ActiveDocument
        Dim request As New DescriptionRequest
        ' The processor is held in a private field, so it can only be inspected through
        ' reflection.
        Dim processorField As FieldInfo = GetType(ChangeRequest).GetField("m_changeProcessor", BindingFlags.NonPublic Or BindingFlags.Instance)

        ' A Terminate before any Execute, when no processor exists yet, must not throw.
        request.Terminate()
        request.Execute(session.Application, New Inventor.ChangeDefinition, document)

        Assert.Equal("Changed by request", document.PropertySets.Item("Design Tracking Properties").Item("Description").Value)
        ' A null field after Execute shows that the processor was ended and released; the
        ' Terminate that follows then has nothing to end.
        Assert.Null(processorField.GetValue(request))
        request.Terminate()

        ' The host undoes a change that its request reports as failed.
        Dim description As Inventor.Property = document.PropertySets.Item("Design Tracking Properties").Item("Description")
        description.Value = "Side"
        request.Succeeds = False
        ' The property is reset to "Side" outside the request, the request writes "Changed by
        ' request" and then reports failure, so the value is expected to be back at "Side".
        request.Execute(session.Application, New Inventor.ChangeDefinition, document)
        Assert.Equal("Side", description.Value)
    End Sub

End Class
