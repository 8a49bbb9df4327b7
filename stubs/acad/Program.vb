' Stand-in for the drafting program (acad), which cannot be had here. It ignores its arguments
' (the real program's start-up script), reads the pipe channel from the flag file, hosts the pipe
' interface there, keeps the system variables, logs every call to acad.log beside the flag file and
' ends on TerminateACAD.
Imports System.IO
Imports scWCFCommonIntf

Module Program

    Sub Main(args As String())
        Dim settings As New clsCommonSettings
        settings.SCIMTempPipeChannel = File.ReadAllText(settings.WCFFlagFileName).Trim()
        Dim drawing As New Drawing(Path.Combine(Path.GetDirectoryName(settings.WCFFlagFileName), "acad.log"))
        Using host As New ServiceWire.NamedPipes.NpHost(settings.SCIMPipeURL)
            host.AddService(Of interSCIM__AutoCad_WCF_API)(drawing)
            host.Open()
            drawing.Ended.Wait()
        End Using
    End Sub

End Module

''' <summary>
''' Answers the add-in's calls: each is logged, and the system variables are kept.
''' </summary>
Class Drawing
    Implements interSCIM__AutoCad_WCF_API

    Private ReadOnly m_logFile As String
    Private ReadOnly m_variables As New Dictionary(Of String, String)
    Public ReadOnly Ended As New Threading.ManualResetEventSlim

    Public Sub New(logFile As String)
        m_logFile = logFile
    End Sub

    Private Sub Log(line As String)
        SyncLock m_variables
            File.AppendAllText(m_logFile, line & vbLf)
        End SyncLock
    End Sub

    Public Function AttemptContact() As Boolean Implements interSCIM__AutoCad_WCF_API.AttemptContact
        Log("AttemptContact")
        Return True
    End Function

    Public Function GetVariable(name As String) As String Implements interSCIM__AutoCad_WCF_API.GetVariable
        Log("GetVariable " & name)
        SyncLock m_variables
            Return If(m_variables.ContainsKey(name), m_variables(name), "")
        End SyncLock
    End Function

    Public Sub SetVariable(name As String, value As String) Implements interSCIM__AutoCad_WCF_API.SetVariable
        Log("SetVariable " & name & " " & value)
        SyncLock m_variables
            m_variables(name) = value
        End SyncLock
    End Sub

    ''' <summary>
    ''' The import runs at once here: USERI3 goes back to 0. Without the connect file that the add-in
    ''' writes (in the working folder it shares) there is nothing to import, and the import fails.
    ''' </summary>
    Public Function SCIMConnect() As Boolean Implements interSCIM__AutoCad_WCF_API.SCIMConnect
        Log("SCIMConnect")
        If Not File.Exists("C:\rcim_work\temp.iscc") Then Return False
        SetVariable("USERI3", "0")
        Return True
    End Function

    Public Sub ActiveDocSendCommand(command As String) Implements interSCIM__AutoCad_WCF_API.ActiveDocSendCommand
        Log("Command " & command)
    End Sub

    Public Function Insert(parameters As List(Of String)) As Boolean Implements interSCIM__AutoCad_WCF_API.Insert
        Log("Insert " & If(parameters Is Nothing, "", String.Join("|", parameters)))
        Return parameters IsNot Nothing AndAlso parameters.Count > 0
    End Function

    Public Sub VPoint() Implements interSCIM__AutoCad_WCF_API.VPoint
        Log("VPoint")
    End Sub

    Public Sub Rotate() Implements interSCIM__AutoCad_WCF_API.Rotate
        Log("Rotate")
    End Sub

    Public Sub Visible(show As Boolean) Implements interSCIM__AutoCad_WCF_API.Visible
        Log("Visible " & show)
    End Sub

    Public Sub MinimizeWindow() Implements interSCIM__AutoCad_WCF_API.MinimizeWindow
        Log("MinimizeWindow")
    End Sub

    Public Sub MaximizeWindow() Implements interSCIM__AutoCad_WCF_API.MaximizeWindow
        Log("MaximizeWindow")
    End Sub

    Public Sub TerminateACAD() Implements interSCIM__AutoCad_WCF_API.TerminateACAD
        Log("TerminateACAD")
        Ended.Set()
    End Sub

End Class
