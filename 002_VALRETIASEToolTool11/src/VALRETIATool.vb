''' <summary>
''' What the add-in shares with its commands and dialogs; VALRETIAAddIn fills it on connection.
''' </summary>
Friend Module VALRETIATool
    Friend SEApplication As SolidEdgeFramework_VALRETIA.Application
    Friend ToolNls As NLS
    Friend ToolOptions As Tool11Options
    Friend MyCommands As ToolCommands
End Module
