''' <summary>
''' A running command: how it shows its dialog and the states it goes through.
''' </summary>
Friend Class ToolCommand
    Friend Property CmdDefinition As CmdDefinition
    Friend Property BehaviorHnd As BehaviorHandler
End Class
