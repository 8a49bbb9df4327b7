' Inventor add-in server that puts four command buttons (Manufacturing Properties, SylaNia 3D
' Connect, Settings and Help) into the part and assembly user interface and switches them on and
' off as the user moves between environments. Activate must run first. It stores the host
' application, builds the four command objects with their button definitions, and subscribes to
' three user-interface events. The event handlers and SCIMConnect all dereference those command
' fields, so nothing else works before it. The handlers place the same buttons on the classic
' command bars and on a ribbon panel, and toggle their Enabled state for part, assembly and sheet
' metal environments. Deactivate unsubscribes and drops every reference.
Imports System.Runtime.InteropServices
Imports Inventor

Namespace ValnoTiaion

    ''' <summary>
    ''' This is the primary AddIn Server class that implements the ApplicationAddInServer interface
    ''' that all Inventor AddIns are required to implement. The communication between Inventor and
    ''' the AddIn is via the methods on this interface.
    ''' </summary>
    <GuidAttribute("1a47c18f-f1af-4fff-a4f0-944dbe3d64fb")>
    <ProgIdAttribute("ValnoTia.StandardAddInServer")>
    Public Class ValnoTiaAddInServer
        Implements Inventor.ApplicationAddInServer, SCIMConnectACIM

        ' Inventor application object.
        Private m_inventorApplication As Inventor.Application = Nothing
        ''' <summary>
        ''' Connect command object; its button is placed and toggled like the others, and
        ''' SCIMConnect calls straight into it.
        ''' </summary>
        Private m_ValnoTiaCmd As ValnoTiaCmd = Nothing
        Private m_MfgPropertiesCmd As MfgPropertiesCmd = Nothing
        ''' <summary>
        ''' Client id shared by every button and ribbon panel, built in Activate as the class GUID
        ''' in braces and upper case.
        ''' </summary>
        Private m_addInCLSIDString As String
        Private m_SylaNiaSettingsCmd As SylaNia3DSettings = Nothing
        Private m_SylaNiaHelpCmd As SylaNia3DHelp
        ''' <summary>
        ''' Held in a field so Deactivate can call RemoveHandler on the same event source it
        ''' subscribed to.
        ''' </summary>
        Private m_userInterfaceEvents As UserInterfaceEvents

        ''' <summary>
        ''' Returns the server object itself, so a client that reaches the add-in through the host's
        ''' automation hook gets this instance and can call SCIMConnect.
        ''' </summary>
        Public ReadOnly Property Automation() As Object Implements ApplicationAddInServer.Automation
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' Creates the four commands with their buttons under the add-in's client id, hooks the
        ''' host's user-interface events and, on the first load, builds the ribbon panels.
        ''' </summary>
        Public Sub Activate(ByVal addInSiteObject As Inventor.ApplicationAddInSite, ByVal firstTime As Boolean) Implements Inventor.ApplicationAddInServer.Activate
            ' The application is kept in the field and also copied into objInvApp, and Deactivate
            ' clears both.
            m_inventorApplication = addInSiteObject.Application
            objInvApp = m_inventorApplication

            ' Reads the GuidAttribute declared on this class, so the client id always matches the
            ' registered COM GUID; "1a47c18f-f1af-4fff-a4f0-944dbe3d64fb" becomes
            ' "{1A47C18F-F1AF-4FFF-A4F0-944DBE3D64FB}".
            Dim addInGuid As GuidAttribute = CType(System.Attribute.GetCustomAttribute(GetType(ValnoTiaAddInServer), GetType(GuidAttribute)), GuidAttribute)
            m_addInCLSIDString = "{" & addInGuid.Value.ToUpper & "}"

            ' Each command is constructed and given its button (display name, internal name,
            ' client id) before the events are hooked, because every handler reads
            ' ButtonDefinition from these fields.
            m_ValnoTiaCmd = New ValnoTiaCmd
            m_ValnoTiaCmd.CreateButton(m_inventorApplication, "SylaNia 3D Connect", "ValnoTia:ValnoTiaCmd", m_addInCLSIDString)
            m_MfgPropertiesCmd = New MfgPropertiesCmd
            m_MfgPropertiesCmd.CreateButton(m_inventorApplication, "Manufacturing Properties", "ValnoTia:MfgPropertiesCmd", m_addInCLSIDString)
            m_SylaNiaSettingsCmd = New SylaNia3DSettings
            m_SylaNiaSettingsCmd.CreateButton(m_inventorApplication, "Settings", "ValnoTia:SylaNia3DSettings", m_addInCLSIDString)
            m_SylaNiaHelpCmd = New SylaNia3DHelp
            m_SylaNiaHelpCmd.CreateButton(m_inventorApplication, "Help", "ValnoTia:SylaNia3DHelp", m_addInCLSIDString)

            ' Subscriptions follow button creation, so a reset or environment event raised from
            ' here on finds all four definitions present.
            m_userInterfaceEvents = m_inventorApplication.UserInterfaceManager.UserInterfaceEvents
            AddHandler m_userInterfaceEvents.OnResetCommandBars, AddressOf UserInterfaceEvents_OnResetCommandBars
            AddHandler m_userInterfaceEvents.OnEnvironmentChange, AddressOf UserInterfaceEvents_OnEnvironmentChange
            AddHandler m_userInterfaceEvents.OnResetRibbonInterface, AddressOf UserInterfaceEvents_OnResetRibbonInterface

            ' The ribbon is built by calling the reset handler directly, but only on the first
            ' load; the Nothing context is harmless because that handler never reads it.
            If firstTime Then
                UserInterfaceEvents_OnResetRibbonInterface(Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Unhooks the user-interface events and lets go of the commands and the host.
        ''' </summary>
        Public Sub Deactivate() Implements Inventor.ApplicationAddInServer.Deactivate
            ' Handlers are removed before the field is cleared, since RemoveHandler needs the same
            ' event source and delegate targets used in Activate.
            RemoveHandler m_userInterfaceEvents.OnResetCommandBars, AddressOf UserInterfaceEvents_OnResetCommandBars
            RemoveHandler m_userInterfaceEvents.OnEnvironmentChange, AddressOf UserInterfaceEvents_OnEnvironmentChange
            RemoveHandler m_userInterfaceEvents.OnResetRibbonInterface, AddressOf UserInterfaceEvents_OnResetRibbonInterface
            m_userInterfaceEvents = Nothing

            ' Releasing the command objects and the host here means any event or SCIMConnect call
            ' after Deactivate would find Nothing.
            m_ValnoTiaCmd = Nothing
            m_MfgPropertiesCmd = Nothing
            m_SylaNiaSettingsCmd = Nothing
            m_SylaNiaHelpCmd = Nothing
            m_inventorApplication = Nothing
            objInvApp = Nothing
        End Sub

        ''' <summary>
        ''' The command id is ignored; the buttons created in Activate are the way the commands are
        ''' reached.
        ''' </summary>
        Public Sub ExecuteCommand(ByVal commandID As Integer) Implements ApplicationAddInServer.ExecuteCommand
        End Sub

        ''' <summary>
        ''' Adds the four buttons, in the same order, to the part feature bar and the assembly panel
        ''' bar, and leaves every other bar alone. Any exception is swallowed, so a failure partway
        ''' through leaves a bar with only some of the buttons.
        ''' </summary>
        Public Sub UserInterfaceEvents_OnResetCommandBars(commandBars As ObjectsEnumerator, context As NameValueMap)
            Try
                For Each CommandBar As CommandBar In commandBars
                    'add to environment
                    If CommandBar.InternalName = "PMxPartFeatureCmdBar" Then
                        CommandBar.Controls.AddButton(m_MfgPropertiesCmd.ButtonDefinition)
                        CommandBar.Controls.AddButton(m_ValnoTiaCmd.ButtonDefinition)
                        CommandBar.Controls.AddButton(m_SylaNiaSettingsCmd.ButtonDefinition)
                        CommandBar.Controls.AddButton(m_SylaNiaHelpCmd.ButtonDefinition)
                    End If

                    ' Check to see if the command bar is the one for the assembly environment
                    If CommandBar.InternalName = "AMxAssemblyPanelCmdBar" Then
                        CommandBar.Controls.AddButton(m_MfgPropertiesCmd.ButtonDefinition)
                        CommandBar.Controls.AddButton(m_ValnoTiaCmd.ButtonDefinition)
                        CommandBar.Controls.AddButton(m_SylaNiaSettingsCmd.ButtonDefinition)
                        CommandBar.Controls.AddButton(m_SylaNiaHelpCmd.ButtonDefinition)
                    End If
                Next
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' For the part, assembly and sheet metal environments, activate or resume enables all four
        ''' buttons, and suspend or terminate disables them. Any other state leaves them as they
        ''' were, and other environments are not touched. Switching from a part to an assembly, for
        ''' example, disables the buttons on the part's suspend and enables them again on the
        ''' assembly's activate.
        ''' </summary>
        Public Sub UserInterfaceEvents_OnEnvironmentChange(environment As Environment, environmentState As EnvironmentStateEnum, beforeOrAfter As EventTimingEnum, context As NameValueMap, ByRef handlingCode As HandlingCodeEnum)
            Dim envName As String
            Try
                envName = environment.InternalName

                If envName = "PMxPartEnvironment" Then
                    ' Or here is the non-short-circuit Boolean operator, which is fine because
                    ' both operands are plain comparisons with no side effects.
                    If environmentState = EnvironmentStateEnum.kActivateEnvironmentState Or environmentState = EnvironmentStateEnum.kResumeEnvironmentState Then
                        m_MfgPropertiesCmd.ButtonDefinition.Enabled = True
                    End If
                    If environmentState = EnvironmentStateEnum.kSuspendEnvironmentState Or environmentState = EnvironmentStateEnum.kTerminateEnvironmentState Then
                        m_MfgPropertiesCmd.ButtonDefinition.Enabled = False
                    End If

                    If environmentState = EnvironmentStateEnum.kActivateEnvironmentState Or environmentState = EnvironmentStateEnum.kResumeEnvironmentState Then
                        m_ValnoTiaCmd.ButtonDefinition.Enabled = True
                    End If
                    If environmentState = EnvironmentStateEnum.kSuspendEnvironmentState Or environmentState = EnvironmentStateEnum.kTerminateEnvironmentState Then
                        m_ValnoTiaCmd.ButtonDefinition.Enabled = False
                    End If

                    If environmentState = EnvironmentStateEnum.kActivateEnvironmentState Or environmentState = EnvironmentStateEnum.kResumeEnvironmentState Then
                        m_SylaNiaSettingsCmd.ButtonDefinition.Enabled = True
                    End If
                    If environmentState = EnvironmentStateEnum.kSuspendEnvironmentState Or environmentState = EnvironmentStateEnum.kTerminateEnvironmentState Then
                        m_SylaNiaSettingsCmd.ButtonDefinition.Enabled = False
                    End If

                    If environmentState = EnvironmentStateEnum.kActivateEnvironmentState Or environmentState = EnvironmentStateEnum.kResumeEnvironmentState Then
                        m_SylaNiaHelpCmd.ButtonDefinition.Enabled = True
                    End If
                    If environmentState = EnvironmentStateEnum.kSuspendEnvironmentState Or environmentState = EnvironmentStateEnum.kTerminateEnvironmentState Then
                        m_SylaNiaHelpCmd.ButtonDefinition.Enabled = False
                    End If
                End If

                ' Same four toggles as the part branch; only the environment name differs.
                If envName = "AMxAssemblyEnvironment" Then
                    If environmentState = EnvironmentStateEnum.kActivateEnvironmentState Or environmentState = EnvironmentStateEnum.kResumeEnvironmentState Then
                        m_MfgPropertiesCmd.ButtonDefinition.Enabled = True
                    End If
                    If environmentState = EnvironmentStateEnum.kSuspendEnvironmentState Or environmentState = EnvironmentStateEnum.kTerminateEnvironmentState Then
                        m_MfgPropertiesCmd.ButtonDefinition.Enabled = False
                    End If

                    If environmentState = EnvironmentStateEnum.kActivateEnvironmentState Or environmentState = EnvironmentStateEnum.kResumeEnvironmentState Then
                        m_ValnoTiaCmd.ButtonDefinition.Enabled = True
                    End If
                    If environmentState = EnvironmentStateEnum.kSuspendEnvironmentState Or environmentState = EnvironmentStateEnum.kTerminateEnvironmentState Then
                        m_ValnoTiaCmd.ButtonDefinition.Enabled = False
                    End If

                    If environmentState = EnvironmentStateEnum.kActivateEnvironmentState Or environmentState = EnvironmentStateEnum.kResumeEnvironmentState Then
                        m_SylaNiaSettingsCmd.ButtonDefinition.Enabled = True
                    End If
                    If environmentState = EnvironmentStateEnum.kSuspendEnvironmentState Or environmentState = EnvironmentStateEnum.kTerminateEnvironmentState Then
                        m_SylaNiaSettingsCmd.ButtonDefinition.Enabled = False
                    End If

                    If environmentState = EnvironmentStateEnum.kActivateEnvironmentState Or environmentState = EnvironmentStateEnum.kResumeEnvironmentState Then
                        m_SylaNiaHelpCmd.ButtonDefinition.Enabled = True
                    End If
                    If environmentState = EnvironmentStateEnum.kSuspendEnvironmentState Or environmentState = EnvironmentStateEnum.kTerminateEnvironmentState Then
                        m_SylaNiaHelpCmd.ButtonDefinition.Enabled = False
                    End If
                End If

                ' Sheet metal gets the same toggling even though no command bar or ribbon panel
                ' for it is built in this class.
                If envName = "MBxSheetMetalEnvironment" Then
                    If environmentState = EnvironmentStateEnum.kActivateEnvironmentState Or environmentState = EnvironmentStateEnum.kResumeEnvironmentState Then
                        m_MfgPropertiesCmd.ButtonDefinition.Enabled = True
                    End If
                    If environmentState = EnvironmentStateEnum.kSuspendEnvironmentState Or environmentState = EnvironmentStateEnum.kTerminateEnvironmentState Then
                        m_MfgPropertiesCmd.ButtonDefinition.Enabled = False
                    End If

                    If environmentState = EnvironmentStateEnum.kActivateEnvironmentState Or environmentState = EnvironmentStateEnum.kResumeEnvironmentState Then
                        m_ValnoTiaCmd.ButtonDefinition.Enabled = True
                    End If
                    If environmentState = EnvironmentStateEnum.kSuspendEnvironmentState Or environmentState = EnvironmentStateEnum.kTerminateEnvironmentState Then
                        m_ValnoTiaCmd.ButtonDefinition.Enabled = False
                    End If

                    If environmentState = EnvironmentStateEnum.kActivateEnvironmentState Or environmentState = EnvironmentStateEnum.kResumeEnvironmentState Then
                        m_SylaNiaSettingsCmd.ButtonDefinition.Enabled = True
                    End If
                    If environmentState = EnvironmentStateEnum.kSuspendEnvironmentState Or environmentState = EnvironmentStateEnum.kTerminateEnvironmentState Then
                        m_SylaNiaSettingsCmd.ButtonDefinition.Enabled = False
                    End If

                    If environmentState = EnvironmentStateEnum.kActivateEnvironmentState Or environmentState = EnvironmentStateEnum.kResumeEnvironmentState Then
                        m_SylaNiaHelpCmd.ButtonDefinition.Enabled = True
                    End If
                    If environmentState = EnvironmentStateEnum.kSuspendEnvironmentState Or environmentState = EnvironmentStateEnum.kTerminateEnvironmentState Then
                        m_SylaNiaHelpCmd.ButtonDefinition.Enabled = False
                    End If

                End If

                ' The event is reported as not handled so the host carries on with its own
                ' processing. If an exception is thrown earlier, the handling code keeps whatever
                ' value the host passed in.
                handlingCode = HandlingCodeEnum.kEventNotHandled
            Catch

            End Try

        End Sub

        ''' <summary>
        ''' Adds a "Router-CIM" panel to the Environments tab of both the Part and Assembly ribbons,
        ''' placed after the add-ins panel (the final False means after, not before). Each panel
        ''' gets its own internal name and client id.
        ''' </summary>
        Public Sub UserInterfaceEvents_OnResetRibbonInterface(context As NameValueMap)
            Try

                ' Both ribbons are looked up by name, so a missing "Assembly" ribbon throws before
                ' the part panel is created.
                Dim ribbons As Ribbons = m_inventorApplication.UserInterfaceManager.Ribbons
                Dim ribbonAssm As Ribbon = ribbons("Assembly")
                Dim ribbonPanelPart As RibbonPanel = ribbons("Part").RibbonTabs("id_TabEnvironments").RibbonPanels.Add("Router-CIM", "PartEnvironmentsRouterCIM3DPanel", "PartRouterCIM3DClientID", "id_PanelP_EnvironmentsAddIns", False)
                ' Only the Manufacturing Properties button is added with large icon and text; the
                ' other three use the default AddButton form.
                ribbonPanelPart.CommandControls.AddButton(m_MfgPropertiesCmd.ButtonDefinition, True, True)
                ribbonPanelPart.CommandControls.AddButton(m_ValnoTiaCmd.ButtonDefinition)
                ribbonPanelPart.CommandControls.AddButton(m_SylaNiaSettingsCmd.ButtonDefinition)
                ribbonPanelPart.CommandControls.AddButton(m_SylaNiaHelpCmd.ButtonDefinition)

                ' If the part panel step throws, for example because a panel with that internal
                ' name already exists, this assembly panel is never added, since one Try covers
                ' both.
                Dim ribbonPanelAssm As RibbonPanel = ribbonAssm.RibbonTabs("id_TabEnvironments").RibbonPanels.Add("Router-CIM", "AssmEnvironmentsRouterCIM3DPanel", "AssmRouterCIM3DClientID", "id_PanelA_EnvironmentsAddIns", False)
                ribbonPanelAssm.CommandControls.AddButton(m_MfgPropertiesCmd.ButtonDefinition, True, True)
                ribbonPanelAssm.CommandControls.AddButton(m_ValnoTiaCmd.ButtonDefinition)
                ribbonPanelAssm.CommandControls.AddButton(m_SylaNiaSettingsCmd.ButtonDefinition)
                ribbonPanelAssm.CommandControls.AddButton(m_SylaNiaHelpCmd.ButtonDefinition)

            Catch ex As Exception
                ' Unlike the other two handlers, a failure here is shown to the user in a message
                ' box rather than ignored.
                MsgBox(ex.ToString())
            End Try
        End Sub

        ''' <summary>
        ''' Loads an icon from this assembly's manifest resources. strName must be the full resource
        ''' name, including the default namespace and any folder path.
        ''' </summary>
        Private Function GetEmbeddedIcon(strName As String) As System.Drawing.Icon
            Dim oStream As System.IO.Stream
            Dim oIcon As System.Drawing.Icon

            'Load the icon from resources
            oStream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(strName)

            ' If no resource has that name the stream is Nothing, and the Icon constructor throws
            ' instead of returning an empty icon.
            oIcon = New System.Drawing.Icon(oStream)

            Return oIcon
        End Function

        ''' <summary>
        ''' This forwards straight to the command object, so m_ValnoTiaCmd must already be set when
        ''' a client calls in.
        ''' </summary>
        Public Sub SCIMConnect() Implements SCIMConnectACIM.SCIMConnect

            ' The True argument is passed through unchanged to the command's ExecuteCommand.
            m_ValnoTiaCmd.ExecuteCommand(True)

        End Sub


    End Class

End Namespace
