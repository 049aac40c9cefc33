''' <summary>
''' Where the user left the floating dialog.
''' </summary>
Public Class Tool11PrivateOptions
    Public Property Form1Left As Integer = 100
    Public Property Form1Top As Integer = 100
End Class
