' Stand-in for the CAD host's (Inventor's) API: documents. Each document is read from one small XML
' file and written back by Save:
'   <Document Type="Part|Assembly" LengthUnits="inch" FrontDirection="0,0,1" Area="12.5">
'     <PropertySet Name="Design Tracking Properties"><Property Name="Stock Number">PLY075</Property></PropertySet>
'     <Occurrence File="Side.ipt" Visible="false" />
'   </Document>
' Every document has the host's standard property sets, empty unless its file gives a value. An
' occurrence whose file is absent is a missing reference.
Imports System.IO

Namespace Inventor

    Public Enum DocumentTypeEnum
        kUnknownDocumentObject
        kPartDocumentObject
        kAssemblyDocumentObject
        kDrawingDocumentObject
    End Enum

    Public Enum UnitsTypeEnum
        kCentimeterLengthUnits
        kMillimeterLengthUnits
        kMeterLengthUnits
        kInchLengthUnits
        kFootLengthUnits
    End Enum

    Public Enum FileFormatEnum
        kMicrosoftExcelFormat
        kTextFileTabDelimitedFormat
    End Enum

    Public Class Documents
        Implements IEnumerable
        Private ReadOnly m_application As Application
        Private ReadOnly m_documents As New List(Of Document)

        Friend Sub New(application As Application)
            m_application = application
        End Sub

        ''' <summary>
        ''' Opens the document file, and the files it references, once; a visible open makes it the
        ''' active document.
        ''' </summary>
        Public Function Open(FullDocumentName As String, Optional OpenVisible As Boolean = True) As Document
            Dim fullName As String = Path.GetFullPath(FullDocumentName)
            Dim document As Document = m_documents.FirstOrDefault(Function(d) d.FullFileName = fullName)
            If document Is Nothing Then
                ' Reads the file as the XML layout described at the top of this file. Inventor
                ' opens its own part and assembly file formats instead.
                Dim root As XElement = XElement.Load(fullName)
                document = Document.Create(CType([Enum].Parse(GetType(DocumentTypeEnum), "k" & root.@Type & "DocumentObject", True), DocumentTypeEnum), fullName)
                document.Read(root, Me)
                m_documents.Add(document)
            End If
            If OpenVisible Then m_application.ActiveDocument = document
            Return document
        End Function

        ''' <summary>
        ''' Makes a new, unsaved document: its FullFileName is empty. It becomes the active document.
        ''' </summary>
        Public Function Add(DocumentType As DocumentTypeEnum) As Document
            Dim document As Document = Document.Create(DocumentType, "")
            m_documents.Add(document)
            m_application.ActiveDocument = document
            Return document
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_documents.GetEnumerator()
        End Function
    End Class

    Public Interface _Document
    End Interface

    Public Class Document
        Implements _Document
        ''' <summary>
        ''' Only a few of Inventor's standard sets and properties exist here. Asking Item for any
        ''' other standard name throws, where Inventor would find it.
        ''' </summary>
        Private Shared ReadOnly StandardProperties As New Dictionary(Of String, String()) From {
            {"Inventor Summary Information", {"Title", "Subject", "Author", "Keywords", "Comments"}},
            {"Inventor Document Summary Information", {"Category", "Manager", "Company"}},
            {"Design Tracking Properties", {"Part Number", "Description", "Stock Number", "Material", "Designer", "Project"}},
            {"Inventor User Defined Properties", {}}
        }

        Protected Sub New(documentType As DocumentTypeEnum, fullFileName As String)
            Me.DocumentType = documentType
            Me.FullFileName = fullFileName
            ComponentDefinition = If(documentType = DocumentTypeEnum.kAssemblyDocumentObject, New AssemblyComponentDefinition(Me), New PartComponentDefinition(Me))
            For Each standard In StandardProperties
                Dim propertySet As PropertySet = PropertySets.Add(standard.Key)
                For Each name As String In standard.Value
                    propertySet.Add("", name)
                Next
            Next
        End Sub

        Friend Shared Function Create(documentType As DocumentTypeEnum, fullFileName As String) As Document
            If documentType = DocumentTypeEnum.kAssemblyDocumentObject Then Return New AssemblyDocument(fullFileName)
            If documentType = DocumentTypeEnum.kPartDocumentObject Then Return New PartDocument(fullFileName)
            Return New Document(documentType, fullFileName)
        End Function

        Public ReadOnly Property DocumentType As DocumentTypeEnum
        Public ReadOnly Property FullFileName As String
        Public ReadOnly Property PropertySets As New PropertySets
        Public ReadOnly Property UnitsOfMeasure As New UnitsOfMeasure
        Public ReadOnly Property DisplaySettings As New DisplaySettings
        Public ReadOnly Property ComponentDefinition As ComponentDefinition
        ''' <summary>The surface area of a part, as its file gives it.</summary>
        Public Property Area As Double

        Public ReadOnly Property FullDocumentName As String
            Get
                Return FullFileName
            End Get
        End Property

        ''' <summary>
        ''' Every document reached through the occurrences, sub-assemblies included, once each.
        ''' </summary>
        Public ReadOnly Property AllReferencedDocuments As List(Of Document)
            Get
                Dim result As New List(Of Document)
                For Each occurrence As ComponentOccurrence In ComponentDefinition.Occurrences
                    Dim referenced As Document = occurrence.ReferencedDocument
                    If referenced IsNot Nothing AndAlso Not result.Contains(referenced) Then
                        result.Add(referenced)
                        result.AddRange(referenced.AllReferencedDocuments.Except(result).ToList())
                    End If
                Next
                Return result
            End Get
        End Property

        Friend Sub Read(root As XElement, documents As Documents)
            UnitsOfMeasure.LengthUnits = CType([Enum].Parse(GetType(UnitsTypeEnum), "k" & If(root.@LengthUnits, "inch") & "LengthUnits", True), UnitsTypeEnum)
            Dim front As Double() = If(root.@FrontDirection, "0,0,1").Split(","c).Select(Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture)).ToArray()
            DisplaySettings.GroundPlaneSettings.FrontDirection = New UnitVector(front(0), front(1), front(2))
            Area = Val(root.@Area)
            For Each setElement In root.<PropertySet>
                Dim propertySet As PropertySet = PropertySets.FirstOrDefault(Function(s) s.Name = setElement.@Name)
                If propertySet Is Nothing Then propertySet = PropertySets.Add(setElement.@Name)
                For Each propertyElement In setElement.<Property>
                    Dim existing As [Property] = propertySet.FirstOrDefault(Function(p) p.Name = propertyElement.@Name)
                    If existing Is Nothing Then propertySet.Add(propertyElement.Value, propertyElement.@Name) Else existing.Value = propertyElement.Value
                Next
            Next
            For Each occurrenceElement In root.<Occurrence>
                Dim referencedFile As String = Path.Combine(Path.GetDirectoryName(FullFileName), occurrenceElement.@File)
                Dim referenced As Document = If(File.Exists(referencedFile), documents.Open(referencedFile, False), Nothing)
                ComponentDefinition.Occurrences.Add(New ComponentOccurrence(occurrenceElement.@File, referenced, occurrenceElement.@Visible <> "false"))
            Next
        End Sub

        ''' <summary>
        ''' Writes the document back to its file; standard properties are written only when not empty.
        ''' </summary>
        Public Sub Save()
            Dim front As UnitVector = DisplaySettings.GroundPlaneSettings.FrontDirection
            Dim root As New XElement("Document",
                New XAttribute("Type", DocumentType.ToString().Replace("DocumentObject", "").Substring(1)),
                New XAttribute("LengthUnits", UnitsOfMeasure.GetStringFromType(UnitsOfMeasure.LengthUnits)),
                New XAttribute("FrontDirection", FormattableString.Invariant($"{front.X},{front.Y},{front.Z}")),
                New XAttribute("Area", Area.ToString(Globalization.CultureInfo.InvariantCulture)))
            For Each propertySet As PropertySet In PropertySets
                root.Add(New XElement("PropertySet", New XAttribute("Name", propertySet.Name),
                    From prop In propertySet Where CStr(prop.Value) <> "" Select New XElement("Property", New XAttribute("Name", prop.Name), CStr(prop.Value))))
            Next
            For Each occurrence As ComponentOccurrence In ComponentDefinition.Occurrences
                root.Add(New XElement("Occurrence", New XAttribute("File", occurrence.FileName), New XAttribute("Visible", If(occurrence.Visible, "true", "false"))))
            Next
            ' Writes the XML layout, not an Inventor file. A document made by Add has an empty
            ' FullFileName, so saving it throws here instead of asking for a name.
            root.Save(FullFileName)
        End Sub
    End Class

    Public Class PartDocument
        Inherits Document

        Friend Sub New(fullFileName As String)
            MyBase.New(DocumentTypeEnum.kPartDocumentObject, fullFileName)
        End Sub
    End Class

    Public Class AssemblyDocument
        Inherits Document

        Friend Sub New(fullFileName As String)
            MyBase.New(DocumentTypeEnum.kAssemblyDocumentObject, fullFileName)
        End Sub
    End Class

    Public Class PropertySets
        Inherits List(Of PropertySet)

        Public Overloads ReadOnly Property Item(Name As String) As PropertySet
            Get
                ' Matches only the set's Name, exactly. Inventor's PropertySets.Item also accepts
                ' an index, the display name or the internal name.
                Return Me.First(Function(s) s.Name = Name)
            End Get
        End Property

        Friend Overloads Function Add(name As String) As PropertySet
            Dim propertySet As New PropertySet(name)
            Add(propertySet)
            Return propertySet
        End Function
    End Class

    Public Class PropertySet
        Inherits List(Of [Property])

        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String

        ''' <summary>
        ''' Like the host, a name the set lacks throws.
        ''' </summary>
        Public Overloads ReadOnly Property Item(Name As String) As [Property]
            Get
                ' Matches only by name. Inventor's PropertySet.Item also accepts an index.
                Return Me.First(Function(p) p.Name = Name)
            End Get
        End Property

        Public Overloads Function Add(PropValue As Object, Name As String) As [Property]
            ' Any set accepts a new property here, and a name already present is added a second
            ' time. Inventor allows additions only to the user-defined set and rejects a duplicate
            ' name.
            Dim prop As New [Property] With {.Name = Name, .Value = PropValue}
            Add(prop)
            Return prop
        End Function
    End Class

    Public Class [Property]
        Public Property Name As String
        Public Property Value As Object
    End Class

    Public Class UnitsOfMeasure
        Public Property LengthUnits As UnitsTypeEnum

        ''' <summary>
        ''' The unit's name in lower case, such as "inch" or "millimeter".
        ''' </summary>
        Public Function GetStringFromType(UnitsType As UnitsTypeEnum) As String
            Dim name As String = UnitsType.ToString()
            Return name.Substring(1, name.Length - 12).ToLower()
        End Function
    End Class

    Public Class DisplaySettings
        Public ReadOnly Property GroundPlaneSettings As New GroundPlaneSettings
    End Class

    Public Class GroundPlaneSettings
        Public Property FrontDirection As New UnitVector(0, 0, 1)
    End Class

    Public Class UnitVector
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double
    End Class

    Public Class ComponentDefinition
        Friend Sub New(document As Document)
            Me.Document = document
        End Sub

        Public ReadOnly Property Document As Document
        Public ReadOnly Property Occurrences As New ComponentOccurrences
    End Class

    Public Class PartComponentDefinition
        Inherits ComponentDefinition

        Friend Sub New(document As Document)
            MyBase.New(document)
        End Sub
    End Class

    Public Class AssemblyComponentDefinition
        Inherits ComponentDefinition

        Friend Sub New(document As Document)
            MyBase.New(document)
            BOM = New BOM(document)
        End Sub

        Public ReadOnly Property BOM As BOM
    End Class

    Public Class ComponentOccurrences
        Inherits List(Of ComponentOccurrence)
    End Class

    Public Class ComponentOccurrence
        Friend Sub New(fileName As String, referenced As Document, visible As Boolean)
            Me.FileName = fileName
            ReferencedDocument = referenced
            Me.Visible = visible
            ReferencedDocumentDescriptor = New DocumentDescriptor With {.ReferenceMissing = referenced Is Nothing}
        End Sub

        Friend ReadOnly Property FileName As String
        Friend ReadOnly Property ReferencedDocument As Document
        Public Property Visible As Boolean
        Public ReadOnly Property ReferencedDocumentDescriptor As DocumentDescriptor

        Public ReadOnly Property Definition As ComponentDefinition
            Get
                Return ReferencedDocument.ComponentDefinition
            End Get
        End Property

        Public ReadOnly Property DefinitionDocumentType As DocumentTypeEnum
            Get
                Return If(ReferencedDocument Is Nothing, DocumentTypeEnum.kUnknownDocumentObject, ReferencedDocument.DocumentType)
            End Get
        End Property

        ''' <summary>
        ''' The occurrences of a referenced assembly; none for a part or a missing reference.
        ''' </summary>
        Public ReadOnly Property SubOccurrences As ComponentOccurrences
            Get
                Return If(ReferencedDocument Is Nothing, New ComponentOccurrences, ReferencedDocument.ComponentDefinition.Occurrences)
            End Get
        End Property

        Public ReadOnly Property MassProperties As MassProperties
            Get
                ' The area is the Area attribute read from the referenced file and is not computed
                ' from geometry as in Inventor. The other mass properties are absent, and a
                ' missing reference gives 0.
                Return New MassProperties With {.Area = If(ReferencedDocument Is Nothing, 0, ReferencedDocument.Area)}
            End Get
        End Property
    End Class

    Public Class DocumentDescriptor
        Public Property ReferenceMissing As Boolean
    End Class

    Public Class MassProperties
        Public Property Area As Double
    End Class

    Public Class BOM
        Private ReadOnly m_document As Document

        Friend Sub New(document As Document)
            m_document = document
        End Sub

        Public Property StructuredViewFirstLevelOnly As Boolean
        Public Property PartsOnlyViewEnabled As Boolean

        ''' <summary>
        ''' Gives the "Parts Only" view once it is enabled.
        ''' </summary>
        Public ReadOnly Property BOMViews As Dictionary(Of String, BOMView)
            Get
                Dim views As New Dictionary(Of String, BOMView)
                If PartsOnlyViewEnabled Then views.Add("Parts Only", New BOMView(m_document))
                Return views
            End Get
        End Property
    End Class

    Public Class BOMView
        Private ReadOnly m_document As Document

        Friend Sub New(document As Document)
            m_document = document
        End Sub

        ''' <summary>
        ''' Writes the parts list: one line for each part file the assembly reaches.
        ''' </summary>
        Public Sub Export(FileName As String, FileFormat As FileFormatEnum)
            ' FileFormat is ignored. Each part file name is written once, one per line, with no
            ' quantities or other BOM columns, unlike Inventor's spreadsheet or delimited export.
            IO.File.WriteAllLines(FileName, From d In m_document.AllReferencedDocuments Where d.DocumentType = DocumentTypeEnum.kPartDocumentObject Select Path.GetFileName(d.FullFileName))
        End Sub
    End Class

End Namespace
