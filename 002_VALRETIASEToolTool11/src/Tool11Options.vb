''' <summary>
''' The tool's options: those of all users and those of this user.
''' </summary>
Public Class Tool11Options
    Public Property GlobalConfig As New Tool11GlobalOptions()
    Public Property PrivateConfig As New Tool11PrivateOptions()
End Class
