''' <summary>
''' What automation clients call on the add-in's Automation object.
''' </summary>
Public Interface SCIMConnectACIM
    Sub SCIMConnect()
End Interface
