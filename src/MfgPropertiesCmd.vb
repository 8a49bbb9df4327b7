' Runs the Manufacturing Properties dialog as one command: a button press starts it with selection
' enabled, shows the dialog modally, then disables interaction and stops, all within the click.
Imports Inventor

''' <summary>
''' Opens the Manufacturing Properties dialog on the active document.
''' </summary>
Class MfgPropertiesCmd
    Inherits Command

    Protected Overrides Sub ButtonDefinition_OnExecute(Context As NameValueMap)
        ' A run still marked as going is stopped first, dropping its interaction events before new
        ' ones are made.
        If m_commandIsRunning Then
            StopCommand()
        End If
        StartCommand()
    End Sub

    Public Overrides Sub StartCommand()
        MyBase.StartCommand()

        SubscribeToEvent(InteractionTypeEnum.kSelection)

        EnableInteraction()

        ExecuteCommand(False)

        ' Must come before StopCommand, which sets m_interactionEvents to Nothing that
        ' DisableInteraction still uses.
        DisableInteraction()

        StopCommand()
    End Sub

    Public Overrides Sub ExecuteCommand(Optional SCIMConnectACIM As Boolean = False)
        Using frmProperties As New frmmProperties
            frmProperties.ShowDialog()
        End Using
    End Sub

    Public Overrides Sub DisableInteraction()
        MyBase.DisableInteraction()

        m_interactionEvents.StatusBarText = String.Empty

    End Sub

End Class
