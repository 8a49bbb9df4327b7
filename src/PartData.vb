''' <summary>
''' What the connect file and the Manufacturing Properties dialog need of one part.
''' </summary>
Public Class PartData
    Public PartName As String = ""
    Public Stock As String = ""
    Public GrainDirection As Double = 0
    Public Material As String = ""
    Public Label(0 To 15) As String
    Public Thickness As Double = 0
End Class
