Imports Inventor
Imports Xunit

Public Class AddInTests

    ''' <summary>
    ''' Assert.Equal compares these as a sequence, so the panels and command bars must hold the
    ''' buttons in exactly this order.
    ''' </summary>
    Private ReadOnly ButtonNames As String() = {"Manufacturing Properties", "SylaNia 3D Connect", "Settings", "Help"}

    <Fact>
    Public Sub ActivateBuildsTheTwoRouterCimPanelsAndDeactivateUnhooks()
        Dim session = StartOn("Side.ipt")
        Dim userInterface As UserInterfaceManager = session.Application.UserInterfaceManager

        For Each ribbonName As String In {"Part", "Assembly"}
            ' Single() fails if the tab holds no panel or more than one, so activation must add
            ' exactly one Router-CIM panel to each ribbon.
            Dim panel As RibbonPanel = userInterface.Ribbons(ribbonName).RibbonTabs("id_TabEnvironments").RibbonPanels.Single()
            Assert.Equal("Router-CIM", panel.DisplayName)
            Assert.Equal(ButtonNames, panel.CommandControls.Select(Function(c) c.ControlDefinition.DisplayName))
            ' Only the first button shows a large icon with text; the second shows neither.
            Assert.True(panel.CommandControls(0).UseLargeIcon And panel.CommandControls(0).ShowText)
            Assert.False(panel.CommandControls(1).UseLargeIcon Or panel.CommandControls(1).ShowText)
        Next
        ' Every button definition is expected to carry this one ClientId.
        Assert.All(Buttons(session.Application), Sub(b) Assert.Equal("{1A47C18F-F1AF-4FFF-A4F0-944DBE3D64FB}", b.ClientId))

        ' A suspend normally disables the buttons (see the theory below), so their staying enabled
        ' shows that Deactivate removed the environment handler.
        session.AddIn.Deactivate()
        userInterface.UserInterfaceEvents.RaiseEnvironmentChange(userInterface.ActiveEnvironment, EnvironmentStateEnum.kSuspendEnvironmentState)
        Assert.All(Buttons(session.Application), Sub(b) Assert.True(b.Enabled))
    End Sub

    <Fact>
    Public Sub CommandBarResetAddsTheFourButtonsToThePartAndAssemblyBars()
        Dim session = StartOn("Side.ipt")
        Dim bars = session.Application.UserInterfaceManager.CommandBars
        ' The stub creates each bar on its first lookup by name and keeps it, so the same
        ' instances are checked below. Only two of the three bars passed in should gain the
        ' buttons.
        session.Application.UserInterfaceManager.UserInterfaceEvents.RaiseResetCommandBars(New ObjectsEnumerator({bars("PMxPartFeatureCmdBar"), bars("AMxAssemblyPanelCmdBar"), bars("PMxPartSketchCmdBar")}))

        Assert.Equal(ButtonNames, bars("PMxPartFeatureCmdBar").Controls.Select(Function(b) b.DisplayName))
        Assert.Equal(ButtonNames, bars("AMxAssemblyPanelCmdBar").Controls.Select(Function(b) b.DisplayName))
        Assert.Empty(bars("PMxPartSketchCmdBar").Controls)
    End Sub

    <Theory>
    <InlineData("PMxPartEnvironment")>
    <InlineData("AMxAssemblyEnvironment")>
    <InlineData("MBxSheetMetalEnvironment")>
    Public Sub EnvironmentChangeEnablesAndDisablesTheButtons(ByVal environmentName As String)
        Dim session = StartOn("Side.ipt")
        Dim events As UserInterfaceEvents = session.Application.UserInterfaceManager.UserInterfaceEvents
        Dim environment As Inventor.Environment = session.Application.UserInterfaceManager.Environments(environmentName)

        ' Each step starts from the state the previous one left, so the sequence runs enabled,
        ' disabled, enabled, disabled, enabled. For example, suspend turns the initially enabled
        ' buttons off, and resume turns them back on.
        For Each change In {(EnvironmentStateEnum.kSuspendEnvironmentState, False), (EnvironmentStateEnum.kResumeEnvironmentState, True),
                            (EnvironmentStateEnum.kTerminateEnvironmentState, False), (EnvironmentStateEnum.kActivateEnvironmentState, True)}
            ' The stub starts the code at kEventHandled, so a kEventNotHandled result also proves
            ' that the add-in's handler ran and wrote the code.
            Assert.Equal(HandlingCodeEnum.kEventNotHandled, events.RaiseEnvironmentChange(environment, change.Item1))
            Assert.All(Buttons(session.Application), Sub(b) Assert.Equal(change.Item2, b.Enabled))
        Next
    End Sub

    <Fact>
    Public Sub OtherEnvironmentsLeaveTheButtonsAsTheyAre()
        Dim session = StartOn("Side.ipt")
        Dim userInterface As UserInterfaceManager = session.Application.UserInterfaceManager
        ' The buttons are disabled first, so the test can see whether the drawing environment's
        ' activation turns them back on.
        userInterface.UserInterfaceEvents.RaiseEnvironmentChange(userInterface.Environments("PMxPartEnvironment"), EnvironmentStateEnum.kSuspendEnvironmentState)

        userInterface.UserInterfaceEvents.RaiseEnvironmentChange(userInterface.Environments("DLxDrawingEnvironment"), EnvironmentStateEnum.kActivateEnvironmentState)

        Assert.All(Buttons(session.Application), Sub(b) Assert.False(b.Enabled))
    End Sub

End Class
