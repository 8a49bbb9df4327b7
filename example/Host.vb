Imports Inventor
Imports ValnoTia.ValnoTiaion

''' <summary>
''' Does the host's part: opens a document in the stand-in host, loads the add-in, presses one of
''' its buttons (or calls SCIMConnect through Automation), saves the documents and unloads it.
''' </summary>
Public Module Host

    Public Sub Main(ByVal args As String())
        If args.Length < 2 Then
            Console.WriteLine("usage: example DOCUMENT ""BUTTON NAME""|SCIMConnect [ENVIRONMENT]")
            Exit Sub
        End If
        Dim session = Start(args(0), If(args.Length > 2, args(2), Nothing))
        If args(1) = "SCIMConnect" Then
            session.AddIn.Automation.SCIMConnect()
        Else
            Press(session.Application, args(1))
        End If
        Finish(session.Application, session.AddIn)
    End Sub

    ''' <summary>
    ''' Opens the document, activates its environment (or the one named), activates the add-in and
    ''' raises the environment change.
    ''' </summary>
    Public Function Start(ByVal documentFile As String, Optional ByVal environmentName As String = Nothing) As (Application As Inventor.Application, AddIn As ValnoTiaAddInServer)
        Dim application As New Inventor.Application
        Dim document As Document = application.Documents.Open(documentFile)
        If environmentName Is Nothing Then
            environmentName = If(document.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject, "AMxAssemblyEnvironment", "PMxPartEnvironment")
        End If
        Dim userInterface As UserInterfaceManager = application.UserInterfaceManager
        userInterface.ActiveEnvironment = userInterface.Environments(environmentName)

        Dim addIn As New ValnoTiaAddInServer
        addIn.Activate(New ApplicationAddInSite(application), True)
        userInterface.UserInterfaceEvents.RaiseEnvironmentChange(userInterface.ActiveEnvironment, EnvironmentStateEnum.kActivateEnvironmentState)
        Return (application, addIn)
    End Function

    Public Sub Press(ByVal application As Inventor.Application, ByVal buttonName As String)
        application.CommandManager.ControlDefinitions.First(Function(b) b.DisplayName = buttonName).Execute()
    End Sub

    Public Sub Finish(ByVal application As Inventor.Application, ByVal addIn As ValnoTiaAddInServer)
        For Each document As Document In application.Documents
            If document.FullFileName <> "" Then document.Save()
        Next
        addIn.Deactivate()
    End Sub

End Module
