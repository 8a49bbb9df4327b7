' Stand-in for the maker's common library scWCFCommonIntf, which cannot be had: only the settings,
' the pipe interface and the log enums that the add-in and the acad stand-in use.
Imports System.IO

Namespace scWCFCommonIntf

    ''' <summary>
    ''' Settings shared by every instance in the process. They point at this machine: the flag file in
    ''' the temporary folder and the acad program at the acad stand-in beside this library.
    ''' </summary>
    Public Class clsCommonSettings
        Private Shared s_noWCF As Boolean = False
        Private Shared s_debugMode As Boolean = False
        Private Shared s_currentAcadPath As String = Path.Combine(Path.GetDirectoryName(GetType(clsCommonSettings).Assembly.Location), "acad", "acad")
        Private Shared s_acad1 As String = "C:\Program Files\Autodesk\AutoCAD 2023\acad.exe"
        Private Shared s_acad2 As String = "C:\Program Files\Autodesk\AutoCAD 2024\acad.exe"
        Private Shared s_acad3 As String = "C:\Program Files\Autodesk\AutoCAD 2025\acad.exe"
        Private Shared s_channel As String = ""

        Public Property NoWCF As Boolean
            Get
                Return s_noWCF
            End Get
            Set(value As Boolean)
                s_noWCF = value
            End Set
        End Property

        Public Property DebugMode As Boolean
            Get
                Return s_debugMode
            End Get
            Set(value As Boolean)
                s_debugMode = value
            End Set
        End Property

        Public Property CurrentAcadPath As String
            Get
                Return s_currentAcadPath
            End Get
            Set(value As String)
                s_currentAcadPath = value
            End Set
        End Property

        Public Property ACAD1 As String
            Get
                Return s_acad1
            End Get
            Set(value As String)
                s_acad1 = value
            End Set
        End Property

        Public Property ACAD2 As String
            Get
                Return s_acad2
            End Get
            Set(value As String)
                s_acad2 = value
            End Set
        End Property

        Public Property ACAD3 As String
            Get
                Return s_acad3
            End Get
            Set(value As String)
                s_acad3 = value
            End Set
        End Property

        Public ReadOnly Property AutocadFileNames As String()
            Get
                Return {"acad.exe"}
            End Get
        End Property

        ''' <summary>
        ''' The add-in writes the pipe channel here, and the acad program reads it at its start.
        ''' </summary>
        Public ReadOnly Property WCFFlagFileName As String
            Get
                Return Path.Combine(Path.GetTempPath(), "SylaNia3D", "WCFStartUp.flag")
            End Get
        End Property

        Public Property SCIMTempPipeChannel As String
            Get
                Return s_channel
            End Get
            Set(value As String)
                s_channel = value
            End Set
        End Property

        Public ReadOnly Property SCIMPipeURL As String
            Get
                Return "SCIM_AutoCad_" & SCIMTempPipeChannel
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The calls the add-in makes on the acad program over the named pipe.
    ''' </summary>
    Public Interface interSCIM__AutoCad_WCF_API
        Function AttemptContact() As Boolean
        Function GetVariable(name As String) As String
        Sub SetVariable(name As String, value As String)
        Function SCIMConnect() As Boolean
        Sub ActiveDocSendCommand(command As String)
        Function Insert(parameters As List(Of String)) As Boolean
        Sub VPoint()
        Sub Rotate()
        Sub Visible(show As Boolean)
        Sub MinimizeWindow()
        Sub MaximizeWindow()
        Sub TerminateACAD()
    End Interface

    Public Enum enumLogSourceTypes
        SCIMAppLog
        SCIMWCFTransmitter
        SCIMWCFDiagnostics
    End Enum

    Public Class enumDiagnosticRecordType
        Public Enum SCIM_Event_ID
            Application_Info
            Application_Status
        End Enum
    End Class

End Namespace
