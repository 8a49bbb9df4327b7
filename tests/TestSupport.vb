Imports System.Reflection
Imports ValnoTia.ValnoTiaion

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestSupport

    Public ReadOnly AcadLog As String = IO.Path.Combine(IO.Path.GetTempPath(), "SylaNia3D", "acad.log")

    ''' <summary>
    ''' Copies the example documents into a new folder and starts the host on one of them.
    ''' </summary>
    Public Function StartOn(ByVal documentName As String, Optional ByVal environmentName As String = Nothing) As (Application As Inventor.Application, AddIn As ValnoTiaAddInServer)
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "ValnoTiaTests", Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        For Each file As String In IO.Directory.GetFiles(IO.Path.Combine(AppFolder, "..", "example", "docs"))
            IO.File.Copy(file, IO.Path.Combine(folder, IO.Path.GetFileName(file)))
        Next
        Return Example.Host.Start(IO.Path.Combine(folder, documentName), environmentName)
    End Function

    ''' <summary>
    ''' Waits until no acad program runs, and fails if one still does after 10 s.
    ''' </summary>
    Public Sub WaitForAcadToEnd()
        Dim deadline As Date = Date.Now.AddSeconds(10)
        While RunningAcads().Length > 0 And Date.Now < deadline
            Threading.Thread.Sleep(100)
        End While
        Xunit.Assert.Empty(RunningAcads())
    End Sub

    ''' <summary>
    ''' The acad programs that still run. Mono reaps an ended child on its finalizer thread, so one that
    ''' has ended stays listed, as a zombie (state Z), for as long as that thread is busy.
    ''' </summary>
    Public Function RunningAcads() As Process()
        Return Process.GetProcessesByName("acad").Where(
            Function(acad)
                Try
                    Return Not IO.File.ReadAllText("/proc/" & acad.Id & "/stat").Contains(") Z ")
                Catch ex As IO.IOException
                    Return False
                End Try
            End Function).ToArray()
    End Function

    Public Function Buttons(ByVal application As Inventor.Application) As List(Of Inventor.ButtonDefinition)
        Return application.CommandManager.ControlDefinitions
    End Function

End Module

''' <summary>
''' Reads and closes the message boxes that a job shows, and hands the first other modal form to an
''' action, from a WinForms timer on the test's own thread.
''' </summary>
Public Class ModalWatcher
    Implements IDisposable

    Private WithEvents m_timer As New Timer With {.Interval = 100}
    Private m_onForm As Action(Of Form)
    Public ReadOnly Messages As New List(Of String)

    Public Sub New(Optional ByVal onForm As Action(Of Form) = Nothing)
        m_onForm = onForm
        m_timer.Start()
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs) Handles m_timer.Tick
        For Each openForm As Form In Application.OpenForms.Cast(Of Form).ToList()
            Dim textField As FieldInfo = openForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If textField IsNot Nothing Then
                Messages.Add(openForm.Text & ": " & textField.GetValue(openForm))
                openForm.Close()
            ElseIf m_onForm IsNot Nothing AndAlso openForm.Modal Then
                Dim onForm As Action(Of Form) = m_onForm
                m_onForm = Nothing
                Try
                    onForm(openForm)
                Catch ex As Exception
                    Messages.Add(ex.ToString())
                    openForm.Close()
                End Try
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_timer.Dispose()
    End Sub
End Class
