Imports System.Globalization

''' <summary>
''' State and helpers shared by the add-in's commands and forms.
''' </summary>
Public Module PublicFunctions

    Private Const SETTINGS_FILE_NAME As String = "SylaNia3DSettings.xml"
    Private Const PROPERTIES_FILE_NAME As String = "SylaNia3DProperties.xml"

    Public objInvApp As Inventor.Application

    ''' <summary>
    ''' The add-in folder, ending with the separator.
    ''' </summary>
    Public ReadOnly AppFolder As String = IO.Path.GetDirectoryName(GetType(PartData).Assembly.Location) & IO.Path.DirectorySeparatorChar

    Public objCommonSettings As New scWCFCommonIntf.clsCommonSettings

    ''' <summary>
    ''' The parts of the active document, keyed by file name without extension.
    ''' </summary>
    Public PartInfo As New PartDataCollection

    ''' <summary>
    ''' The material codes of the settings file: MaterialID, MatDesc, MatCode and Thickness.
    ''' </summary>
    Public MatCodesTbl As DataTable = NewMatCodesTable()

    ''' <summary>
    ''' The names of the properties that feed GrainDirection, Thickness and Label0 to Label15.
    ''' </summary>
    Private ReadOnly PropertyNames As New Dictionary(Of String, String)

    Private Function NewMatCodesTable() As DataTable
        Dim table As New DataTable("MatCodes")
        table.Columns.Add("MaterialID", GetType(Integer))
        table.Columns.Add("MatDesc", GetType(String))
        table.Columns.Add("MatCode", GetType(String))
        table.Columns.Add("Thickness", GetType(Double))
        ' Codes come only from the settings file; Mono's grid, bound before the table is filled, would add blank rows.
        table.DefaultView.AllowNew = False
        Return table
    End Function

    Public Sub dMsgBox(ByVal psMsg As String)
        ' Messages appear only when DebugMode is on.
        If objCommonSettings.DebugMode Then
            MsgBox(psMsg)
        End If
    End Sub

    ''' <summary>
    ''' Refills MatCodesTbl and the property names from the settings file in the add-in folder. A
    ''' missing or broken file throws.
    ''' </summary>
    Public Sub ReadSCIMSettings()
        Dim settings As XElement = XElement.Load(AppFolder & SETTINGS_FILE_NAME)
        MatCodesTbl.Rows.Clear()
        For Each matCode In settings.<MatCode>
            MatCodesTbl.Rows.Add(CInt(matCode.@MaterialID), matCode.@MatDesc, matCode.@MatCode, Double.Parse(matCode.@Thickness, CultureInfo.InvariantCulture))
        Next
        PropertyNames.Clear()
        For Each propertyName In settings.<Property>
            PropertyNames(propertyName.@For) = propertyName.@Name
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds PartInfo from the active document: the part itself, or every part file that the
    ''' assembly's occurrences reach. Hidden occurrences count only when includeHidden is True.
    ''' </summary>
    Public Sub GetPartInfo(ByVal includeHidden As Boolean)
        Dim doc As Inventor.Document = objInvApp.ActiveDocument
        PartInfo.Clear()
        If doc.DocumentType = Inventor.DocumentTypeEnum.kAssemblyDocumentObject Then
            AddOccurrenceParts(doc.ComponentDefinition.Occurrences, includeHidden)
        Else
            AddPartData(doc)
        End If
    End Sub

    Private Sub AddOccurrenceParts(ByVal occurrences As Inventor.ComponentOccurrences, ByVal includeHidden As Boolean)
        For Each oCompOcc As Inventor.ComponentOccurrence In occurrences
            If oCompOcc.ReferencedDocumentDescriptor.ReferenceMissing Then Continue For
            If Not includeHidden And Not oCompOcc.Visible Then Continue For
            If oCompOcc.DefinitionDocumentType = Inventor.DocumentTypeEnum.kAssemblyDocumentObject Then
                AddOccurrenceParts(oCompOcc.SubOccurrences, includeHidden)
            ElseIf oCompOcc.DefinitionDocumentType = Inventor.DocumentTypeEnum.kPartDocumentObject Then
                AddPartData(oCompOcc.Definition.Document)
            End If
        Next
    End Sub

    Private Sub AddPartData(ByVal doc As Inventor.Document)
        Dim partD As New PartData
        partD.PartName = IO.Path.GetFileNameWithoutExtension(doc.FullFileName)
        If PartInfo.Contains(partD.PartName) Then Exit Sub
        partD.Stock = doc.PropertySets.Item("Design Tracking Properties").Item("Stock Number").Value
        partD.Material = doc.PropertySets.Item("Design Tracking Properties").Item("Material").Value
        partD.GrainDirection = Val(GetSettingsPropertyValue(doc, "GrainDirection"))
        partD.Thickness = Val(GetSettingsPropertyValue(doc, "Thickness"))
        For i As Integer = 0 To 15
            partD.Label(i) = GetSettingsPropertyValue(doc, "Label" & i)
        Next
        PartInfo.Add(partD)
    End Sub

    ''' <summary>
    ''' The value of the property that the settings name for this use, or "" where there is none.
    ''' </summary>
    Private Function GetSettingsPropertyValue(ByVal doc As Inventor.Document, ByVal use As String) As String
        Dim name As String = Nothing
        If PropertyNames.TryGetValue(use, name) Then
            For Each oPropertySet As Inventor.PropertySet In doc.PropertySets
                For Each oProperty As Inventor.Property In oPropertySet
                    If oProperty.Name = name Then Return CStr(oProperty.Value)
                Next
            Next
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Adds the property names of every document the assembly references: user-defined ones as
    ''' custom (True), those of the summary and design tracking sets as standard (False). A name
    ''' keeps the flag of the first set that holds it.
    ''' </summary>
    Public Sub GetAssemblyProperties(ByVal doc As Inventor.Document, ByVal objCustDic As Dictionary(Of String, Boolean))
        For Each refDoc As Inventor.Document In doc.AllReferencedDocuments
            For Each oPropertySet As Inventor.PropertySet In refDoc.PropertySets
                Dim setName As String = oPropertySet.Name.ToUpper
                If setName = "INVENTOR USER DEFINED PROPERTIES" Or setName = "INVENTOR SUMMARY INFORMATION" Or setName = "DESIGN TRACKING PROPERTIES" Then
                    For Each oProperty As Inventor.Property In oPropertySet
                        If objCustDic.ContainsKey(oProperty.Name) = False Then
                            objCustDic.Add(oProperty.Name, setName = "INVENTOR USER DEFINED PROPERTIES")
                        End If
                    Next
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Writes the property names with their custom flag to the file that the settings tool reads.
    ''' </summary>
    Public Sub GenerateSettingsXML(ByVal objCustDic As Dictionary(Of String, Boolean))
        Dim properties As New XElement("Properties",
            From entry In objCustDic Select New XElement("Property", New XAttribute("Name", entry.Key), New XAttribute("Custom", entry.Value)))
        properties.Save(AppFolder & PROPERTIES_FILE_NAME)
    End Sub

End Module

''' <summary>
''' PartData keyed by PartName; a name it lacks gives Nothing.
''' </summary>
Public Class PartDataCollection
    Inherits System.Collections.ObjectModel.KeyedCollection(Of String, PartData)

    Protected Overrides Function GetKeyForItem(ByVal item As PartData) As String
        Return item.PartName
    End Function

    Default Public Overloads ReadOnly Property Item(ByVal partName As String) As PartData
        Get
            If Contains(partName) Then Return MyBase.Item(partName)
            Return Nothing
        End Get
    End Property
End Class
