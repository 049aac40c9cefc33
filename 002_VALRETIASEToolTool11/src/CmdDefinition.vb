''' <summary>
''' How a command shows its dialog and whether it follows the mouse.
''' </summary>
Friend Class CmdDefinition
    Friend Property DialogFloating As Boolean
    Friend Property DoMouseEvents As Boolean
End Class
