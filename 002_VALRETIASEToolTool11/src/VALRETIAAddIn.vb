''' <summary>
''' The add-in that Solid Edge loads: it sets up VALRETIATool on connection, and its command 3
''' shows SurfaceDialog, then places the symbol built there on the active sheet.
''' </summary>
Public Class VALRETIAAddIn
    Implements ISolidEdgeAddIn

    Private _surfaceDialog As SurfaceDialog

    Public Sub OnConnection(application As Object) Implements ISolidEdgeAddIn.OnConnection
        Dim addInFile As String = New Uri(GetType(VALRETIAAddIn).Assembly.CodeBase).LocalPath
        VALRETIATool.SEApplication = CType(application, SolidEdgeFramework_VALRETIA.Application)
        VALRETIATool.ToolNls = New NLS(Path.GetFileNameWithoutExtension(addInFile), "EN", Path.GetDirectoryName(addInFile))
        VALRETIATool.ToolOptions = New Tool11Options()
        VALRETIATool.MyCommands = New ToolCommands()
    End Sub

    Public Sub OnDisconnection() Implements ISolidEdgeAddIn.OnDisconnection
        ToolBase.ReleaseCOM(VALRETIATool.SEApplication)
        VALRETIATool.SEApplication = Nothing
    End Sub

    Public Sub OnCommand(commandId As Integer) Implements ISolidEdgeAddIn.OnCommand
        If commandId <> 3 Then Exit Sub
        VALRETIATool.MyCommands.CurrentCommand = New ToolCommand With {
            .CmdDefinition = New CmdDefinition With {.DialogFloating = True},
            .BehaviorHnd = New BehaviorHandler(AddressOf ShowSurfaceDialog, AddressOf ReadSurfaceDialog)}
        VALRETIATool.MyCommands.CurrentCommand.BehaviorHnd.SwitchState(BehaviorHandler.SwitchTransition.Start, 0)
    End Sub

    Private Sub ShowSurfaceDialog(value As Integer)
        _surfaceDialog = New SurfaceDialog()
        _surfaceDialog.Show()
    End Sub

    ''' <summary>
    ''' OK places the dialog's symbol on the active sheet; Abort places nothing.
    ''' </summary>
    Private Sub ReadSurfaceDialog(value As Integer)
        If _surfaceDialog.DialogResult = DialogResult.OK Then
            Dim sheet As Sheet = CType(VALRETIATool.SEApplication.ActiveDocument, DraftDocument).ActiveSheet
            With _surfaceDialog.Symbol
                sheet.SurfaceTextureSymbols.Add(.SurfaceFinishSymbol, .ProductionMethod, .SamplingLength)
            End With
            ToolBase.ReleaseCOM(sheet)
        End If
        _surfaceDialog.Close()
        _surfaceDialog = Nothing
    End Sub
End Class
