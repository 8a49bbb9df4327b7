''' <summary>
''' Shows how far the connect command has got.
''' </summary>
Public Class frmProgressBar

End Class
