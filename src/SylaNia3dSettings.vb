' Gathers the names of the active document's properties into a map from name to flag, writes that
' map as the settings XML through PublicFunctions, then launches the separate settings program
' from the add-in folder. Assemblies hand the gathering to PublicFunctions.GetAssemblyProperties.
' Any other document is read directly from its property sets, with user-defined properties flagged
' True and summary or design tracking ones False. StartCommand runs the whole cycle in one pass.
Imports Inventor

Class SylaNia3DSettings
    Inherits Command

    Private Const MODULE_NAME As String = "SylaNia3dSettings.vb"


    Private m_ActiveDoc As Inventor.Document = Nothing
    Private m_AssemblyDocument As Inventor.AssemblyDocument = Nothing
    ''' <summary>
    ''' Nothing converted to Boolean is False, so a document counts as a non-assembly until
    ''' ActiveDoc is set.
    ''' </summary>
    Private m_IsAssembly As Boolean = Nothing
    Private objDocCollection As Inventor.Documents = Nothing
    Private m_DwgName As String = Nothing
    Private frmProgressBar1 As frmProgressBar = Nothing
    Private m_ResultFileFolder As String = ""
    Private m_ShowResultFolder As Boolean = False

#Region " Properties "
    Private Property DwgName() As String
        Get
            Return m_DwgName
        End Get

        Set(ByVal value As String)
            m_DwgName = value


        End Set
    End Property

    Private Property AssemblyDocument() As Inventor.AssemblyDocument
        Get
            AssemblyDocument = m_AssemblyDocument
        End Get
        Set(ByVal value As Inventor.AssemblyDocument)
            m_AssemblyDocument = value
        End Set
    End Property

    Private Property IsAssembly As Boolean
        Get
            IsAssembly = m_IsAssembly
        End Get
        Set(ByVal value As Boolean)
            m_IsAssembly = value
        End Set
    End Property

    Private Property ActiveDoc() As Inventor.Document
        Get
            ActiveDoc = m_ActiveDoc
        End Get
        Set(ByVal value As Inventor.Document)
            m_ActiveDoc = value
            ' Reading DocumentType makes a Nothing value fail here. Only the assembly branch
            ' updates AssemblyDocument, so a part leaves the earlier one in place.
            If m_ActiveDoc.DocumentType = DocumentTypeEnum.kAssemblyDocumentObject Then
                AssemblyDocument = m_ActiveDoc
                IsAssembly = True
            Else
                IsAssembly = False
            End If
        End Set
    End Property

    Private Property ResultFileFolder() As String
        Get
            ResultFileFolder = m_ResultFileFolder
        End Get
        Set(ByVal value As String)
            m_ResultFileFolder = value
        End Set
    End Property

    Private Property ShowResultFolder() As Boolean
        Get
            ShowResultFolder = m_ShowResultFolder
        End Get
        Set(ByVal value As Boolean)
            m_ShowResultFolder = value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' This routine initializes the command
    ''' </summary>
    ''' <param name="context">As NameValueMap object passed from Inventor. Can be used to determine under which
    ''' circumstances the command was executed.</param>
    Protected Overrides Sub ButtonDefinition_OnExecute(Context As NameValueMap)
        Dim env As Inventor.Environment

        ' Check whether "StopCommand" is executed 
        ' if yes exit the Command
        env = m_application.UserInterfaceManager.ActiveEnvironment
        ' Stopping a run still marked active keeps each base StartCommand matched by a StopCommand
        ' before the new run begins.
        If m_commandIsRunning Then
            StopCommand()
        End If
        StartCommand()

    End Sub

    Public Overrides Sub StartCommand()
        MyBase.StartCommand()

        SubscribeToEvent(InteractionTypeEnum.kSelection)

        EnableInteraction()

        ' This must come before ExecuteCommand, which branches on IsAssembly. With no document
        ' active there are no property names to hand on, so neither runs.
        If PublicFunctions.objInvApp.ActiveDocument IsNot Nothing Then
            ActiveDoc = PublicFunctions.objInvApp.ActiveDocument

            ExecuteCommand(False)
        End If

        DisableInteraction()

        StopCommand()
    End Sub

    ''' <summary>
    ''' This routine does an interaction with the user
    ''' </summary>
    Public Overrides Sub ExecuteCommand(Optional SCIMConnectACIM As Boolean = False)


        ' Keys are property names, and values are True for user-defined and False for built-in
        ' properties. The first set that supplies a name fixes its flag: if a name is in both a
        ' built-in set and the user-defined set, whichever set is enumerated first wins.
        Dim objCustDic As New Dictionary(Of String, Boolean)


        If IsAssembly = True Then

            ' Assemblies skip the property-set loop below, and what ends up in the map is left to
            ' GetAssemblyProperties.
            Call PublicFunctions.GetAssemblyProperties(ActiveDoc, objCustDic)

        Else

            Dim oPropertySets As PropertySets
            oPropertySets = ActiveDoc.PropertySets

            If oPropertySets IsNot Nothing Then
                For Each oPropertySet As PropertySet In oPropertySets
                    ' Set names are upper-cased before comparing, so their letter case does not
                    ' matter. Sets other than these three are skipped.
                    If oPropertySet.Name.ToUpper = "INVENTOR USER DEFINED PROPERTIES" Then

                        For Each oProperty In oPropertySet
                            ' Dictionary.Add throws on an existing key, so a name repeated within
                            ' or across sets is added once.
                            If objCustDic.ContainsKey(oProperty.Name) = False Then
                                objCustDic.Add(oProperty.Name, True)
                            End If

                        Next

                    ElseIf oPropertySet.Name.ToUpper = "INVENTOR SUMMARY INFORMATION" Or oPropertySet.Name.ToUpper = "DESIGN TRACKING PROPERTIES" Then

                        For Each oProperty In oPropertySet
                            If objCustDic.ContainsKey(oProperty.Name) = False Then
                                objCustDic.Add(oProperty.Name, False)
                            End If
                        Next
                    End If
                Next
            End If
        End If


        ' The map can be empty, for example for a document with none of the three sets, and it is
        ' still written before the settings program starts.
        Call PublicFunctions.GenerateSettingsXML(objCustDic)
        ' Process.Start does not wait, so the command stops while the settings program may still
        ' be open.
        Process.Start(PublicFunctions.AppFolder & "SylaNia Settings.exe")

    End Sub

    Public Overrides Sub StopCommand()
        MyBase.StopCommand()
    End Sub

    Public Overrides Sub EnableInteraction()
        MyBase.EnableInteraction()
    End Sub

    Public Overrides Sub DisableInteraction()
        MyBase.DisableInteraction()

        ' Clears the status bar text once the base class has disabled interaction.
        m_interactionEvents.StatusBarText = String.Empty

    End Sub

    ''' <summary>
    ''' Pops up the message only in debug mode.
    ''' </summary>
    Private Sub dMsgBox(ByVal psMsg As String)


        If PublicFunctions.objCommonSettings.DebugMode Then
            MsgBox(psMsg)
        End If

    End Sub

End Class
