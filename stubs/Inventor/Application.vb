' Stand-in for the CAD host's (Inventor's) API: the application, its add-in site, transactions,
' transient objects, translator add-ins and change processors. Documents are kept in memory.
Namespace Inventor

    Public Interface ApplicationAddInServer
        Sub Activate(AddInSiteObject As ApplicationAddInSite, FirstTime As Boolean)
        Sub Deactivate()
        Sub ExecuteCommand(CommandID As Integer)
        ReadOnly Property Automation As Object
    End Interface

    Public Class ApplicationAddInSite
        Public Sub New(application As Application)
            Me.Application = application
        End Sub

        Public ReadOnly Property Application As Application
    End Class

    Public Class Application
        Public Sub New()
            Documents = New Documents(Me)
        End Sub

        Public ReadOnly Property Documents As Documents
        Public Property ActiveDocument As Document
        Public ReadOnly Property UserInterfaceManager As New UserInterfaceManager
        Public ReadOnly Property CommandManager As New CommandManager
        Public ReadOnly Property TransactionManager As New TransactionManager
        Public ReadOnly Property TransientObjects As New TransientObjects
        Public ReadOnly Property ApplicationAddIns As New ApplicationAddIns
        Public ReadOnly Property SoftwareVersion As New SoftwareVersion
    End Class

    Public Class SoftwareVersion
        ''' <summary>
        ''' A fixed value in this stub, whereas Inventor reports the major version of the release
        ''' that is actually running.
        ''' </summary>
        Public Property Major As Integer = 28
    End Class

    ''' <summary>
    ''' Holds named values; reading a name that was never set gives Nothing.
    ''' </summary>
    Public Class NameValueMap
        Private ReadOnly m_values As New Dictionary(Of String, Object)

        Public Property Value(name As String) As Object
            Get
                Dim result As Object = Nothing
                m_values.TryGetValue(name, result)
                Return result
            End Get
            Set(value As Object)
                m_values(name) = value
            End Set
        End Property
    End Class

    Public Class ObjectsEnumerator
        Inherits List(Of Object)

        Public Sub New(items As IEnumerable(Of Object))
            MyBase.New(items)
        End Sub
    End Class

    Public Enum EventTimingEnum
        kBefore
        kAfter
    End Enum

    Public Enum HandlingCodeEnum
        kEventNotHandled
        kEventHandled
        kEventCanceled
    End Enum

    Public Class TransactionManager
        Public Function StartTransaction(document As _Document, displayName As String) As Transaction
            Return New Transaction(CType(document, Document), displayName)
        End Function
    End Class

    ''' <summary>
    ''' Keeps the property values of its document from its start, so that Abort puts them back.
    ''' </summary>
    Public Class Transaction
        Private ReadOnly m_document As Document
        ''' <summary>
        ''' Only property values are kept, and only for properties that exist when the transaction
        ''' starts. Inventor's Abort undoes every change made in the transaction.
        ''' </summary>
        Private ReadOnly m_saved As New List(Of KeyValuePair(Of [Property], Object))

        Friend Sub New(document As Document, displayName As String)
            m_document = document
            Me.DisplayName = displayName
            For Each propertySet As PropertySet In document.PropertySets
                For Each prop As [Property] In propertySet
                    m_saved.Add(New KeyValuePair(Of [Property], Object)(prop, prop.Value))
                Next
            Next
        End Sub

        Public ReadOnly Property DisplayName As String

        Public Sub [End]()
            m_saved.Clear()
        End Sub

        Public Sub Abort()
            For Each saved In m_saved
                saved.Key.Value = saved.Value
            Next
            m_saved.Clear()
        End Sub
    End Class

    Public Enum IOMechanismEnum
        kUnspecifiedIOMechanism
        kFileBrowseIOMechanism
    End Enum

    Public Class TranslationContext
        Public Property Type As IOMechanismEnum
    End Class

    Public Class DataMedium
        Public Property FileName As String
    End Class

    Public Class TransientObjects
        Public Function CreateTranslationContext() As TranslationContext
            Return New TranslationContext
        End Function

        Public Function CreateNameValueMap() As NameValueMap
            Return New NameValueMap
        End Function

        Public Function CreateDataMedium() As DataMedium
            Return New DataMedium
        End Function
    End Class

    Public Class ApplicationAddIns
        Private ReadOnly m_translators As New Dictionary(Of String, TranslatorAddIn)(StringComparer.OrdinalIgnoreCase) From {
            {"{C24E3AC2-122E-11D5-8E91-0010B541CD80}", New TranslatorAddIn("DWG")},
            {"{90AF7F40-0C01-11D5-8E83-0010B541CD80}", New TranslatorAddIn("STEP")}
        }

        Public Function ItemById(clientId As String) As TranslatorAddIn
            ' Only two translator ids are known here, and any other id throws a
            ' KeyNotFoundException. Inventor finds any installed add-in by its id.
            Return m_translators(clientId)
        End Function
    End Class

    ''' <summary>
    ''' Writes a plain file that names the document and the documents it references.
    ''' </summary>
    Public Class TranslatorAddIn
        Friend Sub New(displayName As String)
            Me.DisplayName = displayName
        End Sub

        Public ReadOnly Property DisplayName As String

        Public Function HasSaveCopyAsOptions(sourceObject As Object, context As TranslationContext, options As NameValueMap) As Boolean
            ' Always True, ignoring its arguments and leaving options empty. Inventor's
            ' translators fill options with their default settings.
            Return True
        End Function

        Public Sub SaveCopyAs(sourceObject As Object, context As TranslationContext, options As NameValueMap, targetData As DataMedium)
            Dim document As Document = sourceObject
            ' Writes a short text listing instead of a real translated file, and ignores context
            ' and options.
            Using writer As New IO.StreamWriter(targetData.FileName)
                writer.WriteLine(DisplayName & " copy of " & document.FullFileName)
                For Each referenced As Document In document.AllReferencedDocuments
                    writer.WriteLine(referenced.FullFileName)
                Next
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' Makes the change processor that runs a change on a document.
    ''' </summary>
    Public Class ChangeDefinition
        Public Function CreateChangeProcessor() As ChangeProcessor
            Return New ChangeProcessor
        End Function
    End Class

    Public Delegate Sub ChangeProcessorSink_OnExecuteEventHandler(Document As _Document, Context As NameValueMap, ByRef Succeeded As Boolean)

    Public Class ChangeProcessor
        Public Event OnExecute As ChangeProcessorSink_OnExecuteEventHandler
        Public Event OnTerminate()

        ''' <summary>
        ''' Runs the change on the document, undoes it when it did not succeed, then ends the
        ''' processor. Returns whether it succeeded.
        ''' </summary>
        Public Function Execute(document As _Document) As Boolean
            Dim change As New Transaction(CType(document, Document), "Change")
            Dim succeeded As Boolean = True
            RaiseEvent OnExecute(document, New NameValueMap, succeeded)
            If succeeded Then change.End() Else change.Abort()
            RaiseEvent OnTerminate()
            Return succeeded
        End Function
    End Class

End Namespace
