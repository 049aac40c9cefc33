''' <summary>
''' The add-in's commands; CurrentCommand is the one running.
''' </summary>
Friend Class ToolCommands
    Friend Property CurrentCommand As ToolCommand
End Class
