''' <summary>
''' The choices offered in the surface texture dialog; "/" in a text starts a new line.
''' </summary>
Public Class Tool11GlobalOptions
    Public Property ProductionMethods As New List(Of String) From {"turned", "milled", "ground", "lapped"}
    Public Property SurfaceRoughnessValues As New List(Of String) From {"Ra 0.4", "Ra 0.8", "Ra 1.6", "Ra 3.2", "Ra 6.3", "Rz 25"}
End Class
